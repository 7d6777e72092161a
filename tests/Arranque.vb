<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The start as Sub Main joins it: the client on a fresh company file, its company, and the functions class.
Public Class Arranque
    Public ReadOnly Archivo As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "empresa.db")
    Public ReadOnly Aplicacion As SAPbouiCOM.Application
    Public ReadOnly Compania As SAPbobsCOM.Company
    Public ReadOnly Funciones As FuncionesB1

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(Archivo))
        Dim guiApi As Object = CreateObject("SAPbouiCOM.SboGuiApi")
        guiApi.Connect(Archivo)
        Aplicacion = guiApi.GetApplication()
        Compania = Aplicacion.Company.GetDICompany()
        Funciones = New FuncionesB1(Compania, Aplicacion)
    End Sub

    ' Runs SQL of the test's own on the company file, with the values as parameters; the first value read.
    Public Function Sql(ByVal texto As String, ByVal ParamArray valores() As Object) As Object
        Using conexion As New SqliteConnection("Data Source=" & Archivo)
            conexion.Open()
            Using comando As SqliteCommand = conexion.CreateCommand()
                comando.CommandText = texto
                For i As Integer = 0 To valores.Length - 1
                    comando.Parameters.AddWithValue("@p" & i, valores(i))
                Next
                Return comando.ExecuteScalar()
            End Using
        End Using
    End Function
End Class

' A test class with a start of its own: the fixture and its functions class.
Public MustInherit Class ConArranque
    Implements IClassFixture(Of Arranque)
    Protected ReadOnly A As Arranque, F As FuncionesB1

    Protected Sub New(ByVal arranque As Arranque)
        A = arranque
        F = arranque.Funciones
    End Sub
End Class
