Public Class InicioTests
    Implements IClassFixture(Of Arranque)
    Private ReadOnly A As Arranque

    Public Sub New(ByVal arranque As Arranque)
        A = arranque
    End Sub

    <Fact>
    Public Sub J1_MainConnectsMakesTheFunctionsClassAndOpensContosoPlay()
        Dim titulo As String = Nothing
        Dim cerrar As EventHandler = Nothing
        cerrar = Sub()
                     RemoveHandler System.Windows.Forms.Application.Idle, cerrar
                     titulo = System.Windows.Forms.Application.OpenForms(0).Text
                     System.Windows.Forms.Application.OpenForms(0).Close()
                 End Sub
        AddHandler System.Windows.Forms.Application.Idle, cerrar
        Inicio.Main({Path.Combine(Path.GetDirectoryName(A.Archivo), "inicio.db")})
        Assert.Equal("Contoso Play", titulo)
        Assert.Equal("0", Inicio.Funciones.o3YSm6("SELECT COUNT(*) FROM OUTB"))
    End Sub

    <Fact>
    Public Sub J13_QueryValuesByNameAndIndexWithDefaults()
        Assert.Equal("7", A.Funciones.a9ADf4("SELECT 7 AS Siete", "Siete"))
        Assert.Equal("2", A.Funciones.o3YSm6("SELECT 1, 2", 1))
        Assert.Equal("def", A.Funciones.a9ADf4("SELECT FROM nada", "x", "def"))
        Assert.Equal("def", A.Funciones.o3YSm6("SELECT NULL", 0, "def"))
    End Sub
End Class
