Partial Public Class FuncionesB1

    ' Devuelve el valor como texto; el valor por defecto si es nulo, o si es vacío y no se conserva el vacío
    Public Function ValorComoTexto(ByVal valor As Object, ByVal conservarVacio As Boolean, ByVal valorDefecto As String) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return valorDefecto
        Dim texto As String = valor.ToString()
        If texto = "" AndAlso Not conservarVacio Then Return valorDefecto
        Return texto
    End Function

    ' Siguiente código: el mayor valor numérico del campo en la tabla (con la condición, si la hay) más el paso
    Public Function SiguienteCodigo(ByVal campo As String, ByVal tabla As String, ByVal condicion As String, ByVal paso As Integer) As String
        Dim consulta As String = "SELECT MAX(CAST(""" & campo & """ AS INTEGER)) FROM """ & tabla & """"
        If condicion <> "" Then consulta &= " WHERE " & condicion
        Return (CInt(getRSvalueByIndex(consulta, 0, "0")) + paso).ToString()
    End Function

    ' Elimina las consultas de la categoría; crea la categoría si no existe
    Public Sub EliminarQuery(ByVal categoria As String, ByVal permisos As String)
        Try
            Dim idCategoria As Integer = getIdQueryCat(categoria)
            If idCategoria = -1 Then
                createQueryCategory(categoria, permisos)
            Else
                Dim consultas As Object = getRS("SELECT ""IntrnalKey"" FROM ""OUQR"" WHERE ""QCategory"" = " & idCategoria)
                Dim oUsrQueries As Object = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserQueries)
                Do While Not consultas.EoF
                    If oUsrQueries.GetByKey(consultas.Fields.Item(0).Value, idCategoria) Then oUsrQueries.Remove()
                    consultas.MoveNext()
                Loop
                liberarObjeto(oUsrQueries)
                liberarObjeto(consultas)
            End If
        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("EliminarQuery , Error: " & ex.Message, "FuncionesB1")
        End Try
    End Sub

End Class
