Public Class InicioTests
    Inherits ConArranque

    Public Sub New(ByVal arranque As Arranque)
        MyBase.New(arranque)
    End Sub

    <Fact>
    Public Sub MainConnectsMakesTheFunctionsClassAndOpensContosoPlay()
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
        Assert.Equal("0", Inicio.Funciones.getRSvalueByIndex("SELECT COUNT(*) FROM OUTB"))
    End Sub

    <Fact>
    Public Sub QueryValuesByNameAndIndexWithDefaults()
        Assert.Equal("7", F.getRSvalue("SELECT 7 AS Siete", "Siete"))
        Assert.Equal("2", F.getRSvalueByIndex("SELECT 1, 2", 1))
        Assert.Equal("def", F.getRSvalue("SELECT FROM nada", "x", "def"))
        Assert.Equal("def", F.getRSvalueByIndex("SELECT NULL", 0, "def"))
    End Sub
End Class
