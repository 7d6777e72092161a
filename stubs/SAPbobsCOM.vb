' Stand-in for the ERP's data interface (SAPbobsCOM): the company, its recordsets and the enums.
' The company is one SQLite file, <Server>/<CompanyDB>.db, through Mono.Data.Sqlite. There is no licence
' or user check: the client's sign-in is not rebuilt.
Namespace SAPbobsCOM

    Public Class Company
        Public Server As String = "", CompanyDB As String = "", UserName As String, Password As String
        Public DbUserName As String, DbPassword As String, LicenseServer As String, ExcelDocsPath As String = ""
        Public language As Object
        Public DbServerType As BoDataServerTypes
        Friend Connection As SqliteConnection
        Private LastCode As Integer, LastText As String = ""

        ' Creates the file with the system tables when it is missing, and attaches it again under the
        ' CompanyDB name, so that queries which qualify the tables with it run too.
        Public Function Connect() As Integer
            Return Run(Sub()
                           If Server = "" OrElse CompanyDB = "" Then Throw New ArgumentException("Server and CompanyDB are required")
                           Dim file As String = Path.Combine(Server, CompanyDB & ".db")
                           Dim isNew As Boolean = Not IO.File.Exists(file)
                           Connection = New SqliteConnection("Data Source=" & file)
                           Connection.Open()
                           If isNew Then Execute(New StreamReader(GetType(Company).Assembly.GetManifestResourceStream("schema.sql")).ReadToEnd())
                           Execute("ATTACH DATABASE @p0 AS " & Quote(CompanyDB), file)
                       End Sub)
        End Function

        Public Sub Disconnect()
            Connection.Close()
        End Sub

        Public Sub GetLastError(ByRef errCode As Integer, ByRef errMsg As String)
            errCode = LastCode
            errMsg = LastText
        End Sub

        Public Function GetLastErrorDescription() As String
            Return LastText
        End Function

        Public Function GetBusinessObject(ByVal type As BoObjectTypes) As Object
            Dim made As CompanyObject
            Select Case type
                Case BoObjectTypes.BoRecordset : Return New Recordset(Connection)
                Case BoObjectTypes.BoBridge : Return New SBObob()
                Case BoObjectTypes.oUserTables : made = New UserTablesMD()
                Case BoObjectTypes.oUserFields : made = New UserFieldsMD()
                Case BoObjectTypes.oUserKeys : made = New UserKeysMD()
                Case BoObjectTypes.oUserQueries : made = New UserQueries()
                Case BoObjectTypes.oQueryCategories : made = New QueryCategories()
                Case BoObjectTypes.oFormattedSearches : made = New FormattedSearches()
                Case Else : made = New DynamicSystemStrings()
            End Select
            made.Company = Me
            Return made
        End Function

        Public ReadOnly Property UserTables As UserTables
            Get
                Return New UserTables With {.Company = Me}
            End Get
        End Property

        Public Function GetCompanyService() As CompanyService
            Return New CompanyService With {.Company = Me}
        End Function

        ' Runs one change; its error code and text are kept for GetLastError (0 and "" on success).
        Friend Function Run(ByVal change As Action) As Integer
            Try
                change()
                LastCode = 0
                LastText = ""
            Catch ex As Exception
                LastCode = -1
                LastText = ex.Message
            End Try
            Return LastCode
        End Function

        Friend Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
            Using cmd As SqliteCommand = Command(Connection, sql, values)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Friend Function Rows(ByVal sql As String, ByVal ParamArray values() As Object) As Recordset
            Return New Recordset(Connection).Load(Command(Connection, sql, values))
        End Function

        Friend Shared Function Command(ByVal connection As SqliteConnection, ByVal sql As String, ByVal ParamArray values() As Object) As SqliteCommand
            Dim cmd As SqliteCommand = connection.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function

        Friend Shared Function Quote(ByVal name As String) As String
            Return """" & name.Replace("""", """""") & """"
        End Function
    End Class

    ' What the company hands out works on that company.
    Public MustInherit Class CompanyObject
        Friend Company As Company
    End Class

    ' A query's rows, read whole. SQLite runs the SQL as it is, but for T-SQL's "SELECT TOP n", run as LIMIT n.
    Public Class Recordset
        Private ReadOnly Connection As SqliteConnection
        Friend ReadOnly Names As New List(Of String), Data As New List(Of Object())
        Private Position As Integer

        Friend Sub New(ByVal connection As SqliteConnection)
            Me.Connection = connection
        End Sub

        Public Sub DoQuery(ByVal QueryStr As String)
            Names.Clear()
            Data.Clear()
            Dim top As Match = Regex.Match(QueryStr, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If top.Success Then QueryStr = "SELECT " & top.Groups(2).Value & " LIMIT " & top.Groups(1).Value
            Load(Company.Command(Connection, QueryStr))
        End Sub

        Friend Function Load(ByVal cmd As SqliteCommand) As Recordset
            Position = 0
            Using cmd
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To reader.FieldCount - 1
                        Names.Add(reader.GetName(i))
                    Next
                    While reader.Read()
                        Dim row(reader.FieldCount - 1) As Object
                        reader.GetValues(row)
                        Data.Add(row)
                    End While
                End Using
            End Using
            Return Me
        End Function

        Public ReadOnly Property EoF As Boolean
            Get
                Return Position >= Data.Count
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return Data.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Public Sub MoveFirst()
            Position = 0
        End Sub

        Public Sub MoveNext()
            Position += 1
        End Sub

        ' The value of a column, by index or name, in the current row; Nothing past the last row.
        Friend Function Value(ByVal index As Object) As Object
            Dim i As Integer = If(TypeOf index Is String, Names.FindIndex(Function(n) String.Equals(n, CStr(index), StringComparison.OrdinalIgnoreCase)), CInt(index))
            If i < 0 OrElse i >= Names.Count Then Throw New IndexOutOfRangeException("No field " & CStr(index))
            Return If(EoF, Nothing, Data(Position)(i))
        End Function

        Friend Shared Function OneValue(ByVal value As Object) As Recordset
            Dim result As New Recordset(Nothing)
            result.Names.Add("Value")
            result.Data.Add({value})
            Return result
        End Function
    End Class

    Public Class Fields
        Private ReadOnly Source As Recordset

        Friend Sub New(ByVal source As Recordset)
            Me.Source = source
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Source.Names.Count
            End Get
        End Property

        Public Function Item(ByVal index As Object) As Field
            Return New Field With {.Value = Source.Value(index)}
        End Function
    End Class

    Public Class Field
        Public Value As Object
    End Class

    ' The bridge's date conversions, each a one-row recordset; the text form is yyyyMMdd.
    Public Class SBObob
        Public Function Format_StringToDate(ByVal text As String) As Recordset
            Return Recordset.OneValue(Date.ParseExact(text, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture))
        End Function

        Public Function Format_DateToString(ByVal value As Date) As Recordset
            Return Recordset.OneValue(value.ToString("yyyyMMdd"))
        End Function
    End Class

    Public Enum BoObjectTypes
        BoRecordset
        BoBridge
        oUserTables
        oUserFields
        oUserKeys
        oUserQueries
        oQueryCategories
        oFormattedSearches
        oDynamicSystemStrings
    End Enum

    Public Enum BoDataServerTypes
        dst_HANADB = 9
    End Enum

    Public Enum BoUTBTableType
        bott_NoObject
    End Enum

    Public Enum BoFieldTypes
        db_Alpha
        db_Memo
        db_Numeric
        db_Date
        db_Float
    End Enum

    Public Enum BoFldSubTypes
        st_None
        st_Price
    End Enum

    Public Enum BoYesNoEnum
        tNO
        tYES
    End Enum

    Public Enum BoFormattedSearchActionEnum
        bofsaQuery
    End Enum

    Public Enum ServiceTypes
        ReportLayoutsService
        AlertManagementService
    End Enum

    Public Enum ReportLayoutsServiceDataInterfaces
        rlsdiReportLayoutParams
    End Enum

    Public Enum AlertManagementServiceDataInterfaces
        atsdiAlertManagement
    End Enum

    Public Enum AlertManagementPriorityEnum
        atp_Normal
    End Enum

    Public Enum AlertManagementFrequencyType
        atfi_Minutes
    End Enum

End Namespace
