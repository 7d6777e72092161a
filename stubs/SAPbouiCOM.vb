' Stand-in for the ERP client's UI API (SAPbouiCOM): the application in memory, with its forms, items,
' menus, status bar and message box. Nothing is drawn: what a user would do (pick a combo value, fill a grid)
' and what a test reads back (the status bar, the last message, the activated menu) are plain members.
Namespace SAPbouiCOM

    Public Class SboGuiApi
        Private CompanyFile As String

        ' The connection string is the path of the company's database file.
        Public Sub Connect(ByVal connectionString As String)
            CompanyFile = Path.GetFullPath(connectionString)
        End Sub

        Public Function GetApplication() As Application
            Dim company As New SAPbobsCOM.Company With {.Server = Path.GetDirectoryName(CompanyFile), .CompanyDB = Path.GetFileNameWithoutExtension(CompanyFile)}
            If company.Connect() <> 0 Then Throw New InvalidOperationException(company.GetLastErrorDescription())
            Return New Application(company)
        End Function
    End Class

    Public Class Application
        Public ReadOnly Company As Company
        Public ReadOnly Forms As New Forms
        Public ReadOnly Menus As Menus
        Public ReadOnly StatusBar As New StatusBar
        Public Language As BoLanguages = BoLanguages.ln_English
        Public LastMessage As String, ActivatedMenu As String

        Friend Sub New(ByVal company As SAPbobsCOM.Company)
            Me.Company = New Company(company)
            Menus = New Menus(Me)
            Menus.Add("43520", "Modules", BoMenuType.mt_POPUP, 0)
        End Sub

        ' Answers the default button, as Enter would.
        Public Function MessageBox(ByVal text As String, Optional ByVal defaultButton As Integer = 1, Optional ByVal caption1 As String = "OK",
                                   Optional ByVal caption2 As String = "", Optional ByVal caption3 As String = "") As Integer
            LastMessage = text
            Return defaultButton
        End Function

        ' Adds the forms of an .srf: each form with its uid and FormType, its items and its choose-from-lists.
        Public Sub LoadBatchActions(ByVal xml As String)
            For Each element As XElement In XDocument.Parse(xml).Descendants("form")
                Dim form As Form = Forms.Add(element.Attribute("uid").Value, element.Attribute("FormType").Value)
                For Each item As XElement In element.Descendants("item")
                    form.Items.Add(item.Attribute("uid").Value, CInt(item.Attribute("type").Value))
                Next
                For Each list As XElement In element.Descendants("ChooseFromList")
                    form.ChooseFromLists.Add(list.Attribute("UniqueID").Value, New ChooseFromList())
                Next
            Next
        End Sub
    End Class

    Public Class Company
        Private ReadOnly DICompany As SAPbobsCOM.Company

        Friend Sub New(ByVal company As SAPbobsCOM.Company)
            DICompany = company
        End Sub

        Public Function GetDICompany() As SAPbobsCOM.Company
            Return DICompany
        End Function
    End Class

    Public Class StatusBar
        Public Text As String, Type As BoStatusBarMessageType

        Public Sub SetText(ByVal text As String, Optional ByVal seconds As BoMessageTime = BoMessageTime.bmt_Medium, Optional ByVal type As BoStatusBarMessageType = BoStatusBarMessageType.smt_Error)
            Me.Text = text
            Me.Type = type
        End Sub
    End Class

    Public Class Forms
        Friend ReadOnly List As New List(Of Form)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function Item(ByVal index As Object) As Form
            If Not TypeOf index Is String Then Return List(CInt(index))
            Return Find(Function(form) form.UniqueID = CStr(index), "No form " & CStr(index))
        End Function

        Public ReadOnly Property ActiveForm As Form
            Get
                Return Find(Function(form) form.Selected, "No active form")
            End Get
        End Property

        Public Function GetFormByTypeAndCount(ByVal type As Object, ByVal count As Integer) As Form
            Return Find(Function(form) form.TypeEx = CStr(type) AndAlso form.TypeCount = count, "No form of type " & CStr(type) & " and count " & count)
        End Function

        Private Function Find(ByVal match As Predicate(Of Form), ByVal missing As String) As Form
            Dim found As Form = List.Find(match)
            If found Is Nothing Then Throw New ArgumentException(missing)
            Return found
        End Function

        ' A new form takes the lowest free count of its type, and is the selected one.
        Friend Function Add(ByVal uid As String, ByVal type As String) As Form
            If List.Exists(Function(form) form.UniqueID = uid) Then Throw New ArgumentException("Form " & uid & " already exists")
            Dim count As Integer = 1
            While List.Exists(Function(form) form.TypeEx = type AndAlso form.TypeCount = count)
                count += 1
            End While
            List.ForEach(Sub(form) form.Selected = False)
            List.Add(New Form(Me) With {.UniqueID = uid, .TypeEx = type, .TypeCount = count, .Selected = True})
            Return List(List.Count - 1)
        End Function
    End Class

    Public Class Form
        Private ReadOnly Owner As Forms
        Public UniqueID As String, TypeEx As String, TypeCount As Integer, Selected As Boolean
        Public Mode As BoFormMode = BoFormMode.fm_OK_MODE
        Public ReadOnly Items As New Items
        Public ReadOnly ChooseFromLists As New Dictionary(Of String, ChooseFromList)

        Friend Sub New(ByVal owner As Forms)
            Me.Owner = owner
        End Sub

        Public Sub Close()
            Owner.List.Remove(Me)
            If Selected AndAlso Owner.List.Count > 0 Then Owner.List(Owner.List.Count - 1).Selected = True
        End Sub

        Public Sub Freeze(ByVal freeze As Boolean)
        End Sub

        Public Sub Refresh()
        End Sub
    End Class

    Public Class ChooseFromList
    End Class

    Public Class Items
        Private ReadOnly List As New List(Of Item)

        Public Function Add(ByVal uid As String, ByVal type As BoFormItemTypes) As Item
            If List.Exists(Function(item) item.UniqueID = uid) Then Throw New ArgumentException("Item " & uid & " already exists")
            List.Add(New Item With {.UniqueID = uid, .Type = type})
            Return List(List.Count - 1)
        End Function

        Public Function Item(ByVal uid As String) As Item
            Dim found As Item = List.Find(Function(candidate) candidate.UniqueID = uid)
            If found Is Nothing Then Throw New ArgumentException("No item " & uid)
            Return found
        End Function
    End Class

    Public Class Item
        Public UniqueID As String, Type As BoFormItemTypes, LinkTo As String, DisplayDesc As Boolean, Visible As Boolean = True
        Public Left As Integer, Top As Integer, Width As Integer, Height As Integer, FromPane As Integer, ToPane As Integer
        Public ReadOnly Specific As New Specific
    End Class

    ' What an item holds: a caption or text, a combo's values and selection, or a grid's data and columns.
    Public Class Specific
        Public Caption As String, [String] As String, Selected As ValidValue
        Public ReadOnly ValidValues As New ValidValues
        Public ReadOnly DataTable As New DataTable
        Public ReadOnly Columns As New Keyed(Of Column)

        Public ReadOnly Property Rows As DataRows
            Get
                Return DataTable.Rows
            End Get
        End Property

        ' The user picks a combo value.
        Public Sub [Select](ByVal value As String)
            Selected = ValidValues.List.Find(Function(valid) valid.Value = value)
        End Sub
    End Class

    Public Class ValidValues
        Friend ReadOnly List As New List(Of ValidValue)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function Item(ByVal index As Integer) As ValidValue
            Return List(index)
        End Function

        Public Sub Add(ByVal value As String, ByVal description As String)
            List.Add(New ValidValue With {.Value = value, .Description = description})
        End Sub

        Public Sub Remove(ByVal index As Integer, ByVal searchKey As BoSearchKey)
            List.RemoveAt(index)
        End Sub
    End Class

    Public Class ValidValue
        Public Value As String, Description As String
    End Class

    Public Class DataTable
        Public ReadOnly Columns As New List(Of String)
        Public ReadOnly Rows As New DataRows

        Public Function GetValue(ByVal column As Object, ByVal row As Integer) As Object
            Return Rows.List(row)(If(TypeOf column Is String, Columns.IndexOf(CStr(column)), CInt(column)))
        End Function
    End Class

    Public Class DataRows
        Friend ReadOnly List As New List(Of Object())

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Sub Add(ByVal ParamArray values() As Object)
            List.Add(values)
        End Sub

        Public Sub Remove(ByVal row As Integer)
            List.RemoveAt(row)
        End Sub
    End Class

    ' A grid's columns by uid and a column's cells by row, each made when first asked for.
    Public Class Keyed(Of T As New)
        Private ReadOnly Map As New Dictionary(Of Object, T)

        Public Function Item(ByVal key As Object) As T
            If Not Map.ContainsKey(key) Then Map(key) = New T()
            Return Map(key)
        End Function
    End Class

    Public Class Column
        Public ReadOnly Cells As New Keyed(Of Cell)
    End Class

    Public Class Cell
        Public ReadOnly Specific As New Specific
    End Class

    Public Class Menus
        Private ReadOnly App As Application
        Private ReadOnly List As New List(Of MenuItem)

        Friend Sub New(ByVal app As Application)
            Me.App = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ' A menu by its position here, or by its id anywhere below this one.
        Public Function Item(ByVal uid As Object) As MenuItem
            If Not TypeOf uid Is String Then Return List(CInt(uid))
            Dim found As MenuItem = Find(CStr(uid))
            If found Is Nothing Then Throw New ArgumentException("No menu " & CStr(uid))
            Return found
        End Function

        Public Function Exists(ByVal uid As String) As Boolean
            Return Find(uid) IsNot Nothing
        End Function

        Private Function Find(ByVal uid As String) As MenuItem
            For Each menu As MenuItem In List
                If menu.UID = uid Then Return menu
                Dim inner As MenuItem = menu.SubMenus.Find(uid)
                If inner IsNot Nothing Then Return inner
            Next
            ' The client lists each user table of its company, in the order they were made, as 51201, 51202, …
            Dim number As Integer
            If Me IsNot App.Menus OrElse Not Integer.TryParse(uid, number) OrElse number < 51201 Then Return Nothing
            Dim rs As SAPbobsCOM.Recordset = App.Company.GetDICompany().Rows("SELECT TableName || ' - ' || Descr FROM OUTB ORDER BY rowid LIMIT 1 OFFSET @p0", number - 51201)
            Return If(rs.EoF, Nothing, New MenuItem(App) With {.UID = uid, .String = CStr(rs.Data(0)(0)), .Type = BoMenuType.mt_STRING})
        End Function

        Public Sub Remove(ByVal menu As MenuItem)
            If Not List.Remove(menu) Then List.ForEach(Sub(parent) parent.SubMenus.Remove(menu))
        End Sub

        ' A menu id is unique in the whole application.
        Public Function Add(ByVal uid As String, ByVal caption As String, ByVal type As BoMenuType, ByVal position As Integer) As MenuItem
            If App.Menus.Exists(uid) Then Throw New ArgumentException("Menu " & uid & " already exists")
            Dim menu As New MenuItem(App) With {.UID = uid, .String = caption, .Type = type}
            List.Insert(Math.Min(position, List.Count), menu)
            Return menu
        End Function
    End Class

    Public Class MenuItem
        Private ReadOnly App As Application
        Public UID As String, [String] As String, Image As String, Type As BoMenuType
        Public ReadOnly SubMenus As Menus

        Friend Sub New(ByVal app As Application)
            Me.App = app
            SubMenus = New Menus(app)
        End Sub

        ' The user opens the menu's window.
        Public Sub Activate()
            App.ActivatedMenu = UID
        End Sub
    End Class

    ' The events that the client hands to an add-on.
    Public Class ItemEvent
        Public FormUID As String, ItemUID As String
    End Class

    Public Class ChooseFromListEvent
        Inherits ItemEvent
        Public ChooseFromListUID As String, SelectedObjects As DataTable
    End Class

    Public Enum BoMessageTime
        bmt_Short
        bmt_Medium
    End Enum

    Public Enum BoStatusBarMessageType
        smt_None
        smt_Warning
        smt_Error
        smt_Success
    End Enum

    Public Enum BoFormItemTypes
        it_BUTTON
        it_STATIC
        it_EDIT
        it_EXTEDIT
        it_FOLDER
        it_COMBO_BOX
        it_GRID
    End Enum

    Public Enum BoMenuType
        mt_STRING
        mt_POPUP
    End Enum

    Public Enum BoSearchKey
        psk_Index
    End Enum

    Public Enum BoFormMode
        fm_OK_MODE
        fm_UPDATE_MODE
    End Enum

    Public Enum BoLanguages
        ln_English
        ln_Spanish
        ln_Spanish_Ar
        ln_Spanish_La
        ln_Spanish_Pa
    End Enum

End Namespace
