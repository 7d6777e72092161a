' Stand-in for the data interface's metadata objects (SAPbobsCOM): user tables, user fields and user keys,
' and the rows of a user table. A user table X is the SQL table "@X" with Code and Name (listed in OUTB);
' a user field F is the column U_F and a CUFD row (its valid values in UFD1) with TableID as the caller
' gives it; a user key is an index on the table.
Namespace SAPbobsCOM

    Public Class UserTablesMD
        Inherits CompanyObject
        Public TableName As String, TableDescription As String, TableType As BoUTBTableType

        Public Function GetByKey(ByVal name As String) As Boolean
            Dim rs As Recordset = Company.Rows("SELECT Descr, ObjectType FROM OUTB WHERE TableName = @p0", name)
            If rs.EoF Then Return False
            TableName = name
            TableDescription = Convert.ToString(rs.Data(0)(0))
            TableType = CInt(rs.Data(0)(1))
            Return True
        End Function

        Public Function Add() As Integer
            Return Company.Run(Sub()
                                   Company.Execute("INSERT INTO OUTB (TableName, Descr, ObjectType) VALUES (@p0, @p1, @p2)", TableName, TableDescription, CInt(TableType))
                                   Company.Execute("CREATE TABLE " & Company.Quote("@" & TableName) & " (Code TEXT PRIMARY KEY, Name TEXT)")
                               End Sub)
        End Function
    End Class

    Public Class UserFieldsMD
        Inherits CompanyObject
        Private FieldID As Integer = -1
        Public TableName As String, Name As String, Description As String, Type As BoFieldTypes, SubType As BoFldSubTypes
        Public LinkedTable As String = "", LinkedUDO As String = "", DefaultValue As String = "", Mandatory As BoYesNoEnum
        Public ReadOnly ValidValues As New Lines

        Public Function GetByKey(ByVal table As String, ByVal id As Integer) As Boolean
            Dim rs As Recordset = Company.Rows("SELECT AliasID, Descr, TypeID, EditType, Dflt, Mandatory, RTable, RelUDO FROM CUFD WHERE TableID = @p0 AND FieldID = @p1", table, id)
            If rs.EoF Then Return False
            Dim row() As Object = rs.Data(0)
            TableName = table : FieldID = id : Name = Convert.ToString(row(0)) : Description = Convert.ToString(row(1)) : Type = CInt(row(2)) : SubType = CInt(row(3))
            DefaultValue = Convert.ToString(row(4)) : Mandatory = CInt(row(5)) : LinkedTable = Convert.ToString(row(6)) : LinkedUDO = Convert.ToString(row(7))
            ValidValues.Items.Clear()
            rs = Company.Rows("SELECT FldValue, Descr FROM UFD1 WHERE TableID = @p0 AND FieldID = @p1 ORDER BY IndexID", table, id)
            For Each line As Object() In rs.Data
                ValidValues.Items.Add({CStr(line(0)), CStr(line(1))})
            Next
            Return True
        End Function

        Public Function Add() As Integer
            Return Company.Run(Sub()
                                   Company.Execute("ALTER TABLE " & Company.Quote(TableName) & " ADD COLUMN " & Company.Quote("U_" & Name))
                                   FieldID = Company.Rows("SELECT IFNULL(MAX(FieldID) + 1, 0) FROM CUFD WHERE TableID = @p0", TableName).Data(0)(0)
                                   Save("INSERT INTO CUFD (TableID, FieldID, AliasID, Descr, TypeID, EditType, Dflt, Mandatory, RTable, RelUDO) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)")
                               End Sub)
        End Function

        Public Function Update() As Integer
            Return Company.Run(Sub() Save("UPDATE CUFD SET AliasID = @p2, Descr = @p3, TypeID = @p4, EditType = @p5, Dflt = @p6, Mandatory = @p7, RTable = @p8, RelUDO = @p9 WHERE TableID = @p0 AND FieldID = @p1"))
        End Function

        Private Sub Save(ByVal sql As String)
            Company.Execute(sql, TableName, FieldID, Name, Description, CInt(Type), CInt(SubType), DefaultValue, CInt(Mandatory), LinkedTable, LinkedUDO)
            Company.Execute("DELETE FROM UFD1 WHERE TableID = @p0 AND FieldID = @p1", TableName, FieldID)
            Dim index As Integer = 0
            For Each line As String() In ValidValues.Stored
                Company.Execute("INSERT INTO UFD1 (TableID, FieldID, IndexID, FldValue, Descr) VALUES (@p0, @p1, @p2, @p3, @p4)", TableName, FieldID, index, line(0), line(1))
                index += 1
            Next
        End Sub
    End Class

    Public Class UserKeysMD
        Inherits CompanyObject
        Public KeyName As String, TableName As String, Unique As BoYesNoEnum
        Public ReadOnly Elements As New Lines

        Public Function Add() As Integer
            Dim columns As IEnumerable(Of String) = Elements.Stored.Select(Function(line) Company.Quote("U_" & line(0)))
            Return Company.Run(Sub() Company.Execute("CREATE " & If(Unique = BoYesNoEnum.tYES, "UNIQUE ", "") & "INDEX " & Company.Quote(TableName & "_" & KeyName) &
                                                     " ON " & Company.Quote(TableName) & " (" & String.Join(", ", columns) & ")"))
        End Function
    End Class

    ' The lines of a metadata object (valid values, key elements): one is current; Add appends an empty
    ' line and makes it current, Delete removes the current one. Empty lines are not stored.
    Public Class Lines
        Friend ReadOnly Items As New List(Of String())
        Private Current As Integer

        Public Property Value As String
            Get
                Return Line()(0)
            End Get
            Set(ByVal text As String)
                Line()(0) = text
            End Set
        End Property

        Public Property ColumnAlias As String
            Get
                Return Value
            End Get
            Set(ByVal text As String)
                Value = text
            End Set
        End Property

        Public Property Description As String
            Get
                Return Line()(1)
            End Get
            Set(ByVal text As String)
                Line()(1) = text
            End Set
        End Property

        Public Sub Add()
            Items.Add({"", ""})
            Current = Items.Count - 1
        End Sub

        Public Sub Delete()
            If Items.Count > 0 Then Items.RemoveAt(Current)
            Current = Math.Max(0, Math.Min(Current, Items.Count - 1))
        End Sub

        Private Function Line() As String()
            If Items.Count = 0 Then Add()
            Return Items(Current)
        End Function

        Friend ReadOnly Property Stored As IEnumerable(Of String())
            Get
                Return Items.Where(Function(item) item(0) <> "")
            End Get
        End Property
    End Class

    Public Class UserTables
        Inherits CompanyObject

        Public Function Item(ByVal name As String) As UserTable
            Return New UserTable With {.Company = Company, .Table = Company.Quote("@" & name)}
        End Function
    End Class

    ' A row of the user table: Code, Name and the user fields set through UserFields.Fields.Item(name).Value.
    Public Class UserTable
        Inherits CompanyObject
        Friend Table As String
        Public Code As Object, Name As Object
        Public ReadOnly UserFields As New UserFields

        Public Function GetByKey(ByVal key As Object) As Boolean
            Return Not Company.Rows("SELECT Code FROM " & Table & " WHERE Code = @p0", CStr(key)).EoF
        End Function

        Public Function Add() As Integer
            Dim columns As New List(Of String) From {"Code", "Name"}
            Dim values As New List(Of Object) From {CStr(Code), CStr(Name)}
            For Each field As KeyValuePair(Of String, Field) In UserFields.Values
                columns.Add(Company.Quote(field.Key))
                values.Add(field.Value.Value)
            Next
            Dim names As IEnumerable(Of String) = Enumerable.Range(0, values.Count).Select(Function(i) "@p" & i)
            Return Company.Run(Sub() Company.Execute("INSERT INTO " & Table & " (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", names) & ")", values.ToArray()))
        End Function
    End Class

    Public Class UserFields
        Friend ReadOnly Values As New Dictionary(Of String, Field)

        Public ReadOnly Property Fields As UserFields
            Get
                Return Me
            End Get
        End Property

        Public Function Item(ByVal name As String) As Field
            If Not Values.ContainsKey(name) Then Values(name) = New Field()
            Return Values(name)
        End Function
    End Class

End Namespace
