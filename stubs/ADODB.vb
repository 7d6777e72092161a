' Stand-in for ADODB with the Excel OLE DB providers: Open reads the workbook named by "Data Source" with
' ExcelDataReader, each sheet becoming an in-memory SQLite table "<sheet>$" whose first row names the
' columns (HDR=YES) and whose values are text (IMEX=1); a command runs its text there.
Namespace ADODB

    Public Class Connection
        Public ConnectionString As String, CommandTimeout As Integer
        Friend Database As SqliteConnection

        Public Sub Open()
            Dim settings As New Data.Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Database = New SqliteConnection("Data Source=:memory:")
            Database.Open()
            Using stream As Stream = File.OpenRead(CStr(settings("Data Source"))), reader As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream)
                Do
                    Dim table As String = SAPbobsCOM.Company.Quote(reader.Name & "$"), columns As String = Nothing
                    While reader.Read()
                        Dim values() As Object = Enumerable.Range(0, reader.FieldCount).Select(Function(i) CObj(Convert.ToString(reader.GetValue(i)))).ToArray()
                        Dim sql As String = "INSERT INTO " & table & " VALUES (" & String.Join(", ", values.Select(Function(v, i) "@p" & i)) & ")"
                        If columns Is Nothing Then
                            columns = String.Join(", ", values.Select(Function(v) SAPbobsCOM.Company.Quote(CStr(v))))
                            sql = "CREATE TABLE " & table & " (" & columns & ")"
                        End If
                        SAPbobsCOM.Company.Command(Database, sql, values).ExecuteNonQuery()
                    End While
                Loop While reader.NextResult()
            End Using
        End Sub
    End Class

    Public Class Command
        Public ActiveConnection As Connection, CommandText As String

        Public Function Execute() As Recordset
            Dim result As New Recordset(ActiveConnection.Database)
            result.DoQuery(CommandText)
            Return result
        End Function
    End Class

    Public Class Recordset
        Inherits SAPbobsCOM.Recordset

        Friend Sub New(ByVal database As SqliteConnection)
            MyBase.New(database)
        End Sub
    End Class

End Namespace
