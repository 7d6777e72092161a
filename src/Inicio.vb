Public Module Inicio
    ' La instancia de funciones que usa el código del Add-On
    Public Funciones As k8BAn9

    Sub Main(ByVal args() As String)
        Dim guiApi As Object = CreateObject("SAPbouiCOM.SboGuiApi")
        guiApi.Connect(args(0))
        Dim aplicacion As Object = guiApi.GetApplication()
        Funciones = New k8BAn9(aplicacion.Company.GetDICompany(), aplicacion)
        Application.Run(New Skeleton)
    End Sub
End Module
