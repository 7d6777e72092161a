Public Module Inicio
    ' La instancia de funciones que usa el código del Add-On
    Public Funciones As FuncionesB1

    Sub Main(ByVal args() As String)
        Dim guiApi As Object = CreateObject("SAPbouiCOM.SboGuiApi")
        guiApi.Connect(args(0))
        Dim aplicacion As Object = guiApi.GetApplication()
        Funciones = New FuncionesB1(aplicacion.Company.GetDICompany(), aplicacion)
        Application.Run(New Skeleton)
    End Sub
End Module
