Namespace Utilitario
    Public Class Util_Log
        ' Agrega "fecha, mensaje" al archivo Logs\<archivo>.txt de la carpeta actual
        Public Shared Sub Escribir_Log(ByVal mensaje As String, ByVal archivo As String)
            Dim ruta As String = System.IO.Directory.GetCurrentDirectory & "\Logs"
            System.IO.Directory.CreateDirectory(ruta)
            System.IO.File.AppendAllText(ruta & "\" & archivo & ".txt", DateTime.Now & ", " & mensaje & Environment.NewLine)
        End Sub
    End Class
End Namespace
