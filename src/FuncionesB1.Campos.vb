Imports System.Net.Mail
Imports System.Runtime.InteropServices


Partial Public Class FuncionesB1

#Region "Variables Globales"

#End Region

#Region "Backend"

#Region "FUNCIONES SQL"

    ''' <summary>
    ''' Returns True only when CUFD has a row for this table and alias; a failed query is logged and
    ''' returns False.
    ''' </summary>
    Public Function checkCampoBD(gs_nombre_Tabla As String, gs_alias_Campo As String) As Boolean
        Dim lb_existeCampo As Boolean = False
        Dim ls_consulta As String = ""

        Dim lRs_resultados As Object = Nothing

        Try
            lRs_resultados = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

            ' DbServerType "9" takes the branch with quoted identifiers qualified by the CompanyDB
            ' schema; every other server type uses plain identifiers on CUFD.
            If (fCompany.DbServerType = "9") Then
                ' Single quotes in the table and alias are doubled so they stay inside the SQL
                ' string literals.
                ls_consulta = " SELECT ""TableID""  FROM """ & fCompany.CompanyDB & """.""CUFD""  WHERE ""TableID"" ='" & Replace(gs_nombre_Tabla, "'", "''") & "' AND ""AliasID"" = '" & Replace(gs_alias_Campo, "'", "''") & "'"
            Else
                ls_consulta = "SELECT TableID  FROM CUFD  WHERE TableID ='" & Replace(gs_nombre_Tabla, "'", "''") & "' AND AliasID = '" & Replace(gs_alias_Campo, "'", "''") & "'"
            End If

            lRs_resultados.DoQuery(ls_consulta)
            If lRs_resultados.EoF = False Then
                lb_existeCampo = True
            End If
            LiberarObjeto(lRs_resultados)

        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("FUN_CreaCampos_checkCampoBD_Catch, Query: " & ls_consulta, "FuncionesB1")
            Utilitario.Util_Log.Escribir_Log("FUN_CreaCampos_checkCampoBD_Catch, Nombre Tabla: " & gs_nombre_Tabla & "- Nombre Campo: " & gs_alias_Campo & "-Error: " & ex.Message.ToString, "FuncionesB1")
        End Try

        checkCampoBD = lb_existeCampo
    End Function

    ''' <summary>
    ''' Returns the FieldID as text, or "" when no row matches or the query fails, because errors
    ''' are swallowed.
    ''' </summary>
    Public Function getCampoID(gs_nombre_Tabla As String, gs_alias_Campo As String) As String

        Dim ls_campoExiste As String = ""
        Dim ls_consulta As String = ""

        Dim lRs_resultados As Object = Nothing

        Try
            lRs_resultados = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

            If (fCompany.DbServerType = "9") Then
                ls_consulta = " SELECT ""FieldID""  FROM """ & fCompany.CompanyDB & """.""CUFD""  WHERE ""TableID"" ='" & Replace(gs_nombre_Tabla, "'", "''") & "' AND ""AliasID"" = '" & Replace(gs_alias_Campo, "'", "''") & "'"
            Else
                ls_consulta = "SELECT FieldID  FROM CUFD  WHERE TableID ='" & Replace(gs_nombre_Tabla, "'", "''") & "' AND AliasID = '" & Replace(gs_alias_Campo, "'", "''") & "'"
            End If

            lRs_resultados.DoQuery(ls_consulta)

            ' If several rows match, the loop keeps the FieldID of the last one read.
            Do While Not lRs_resultados.EoF
                ls_campoExiste = lRs_resultados.Fields.Item("FieldID").Value

                lRs_resultados.MoveNext()
            Loop

            LiberarObjeto(lRs_resultados)
            Marshal.ReleaseComObject(lRs_resultados)
            lRs_resultados = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()

        Catch ex As Exception

        End Try

        getCampoID = ls_campoExiste
    End Function


#End Region

#Region "FUNCIONES DE CREACION DE OBJETOS"

    ''' <summary>
    ''' Permite crear un campo de usuario (UDF) del tipo 
    ''' SAPbobsCOM.BoFieldTypes.db_Alpha Texto
    ''' SAPbobsCOM.BoFieldTypes.db_Date Fecha
    ''' SAPbobsCOM.BoFieldTypes.db_Float Numérico
    ''' SAPbobsCOM.BoFieldTypes.db_Memo Memo
    ''' </summary>
    ''' <param name="NombreTablaxx"> Nombre de la tabla donde se creara el campo</param>
    ''' <param name="NombreCampoxx">Nombre del campo a crear</param>
    ''' <param name="DescripcionCampoxx">Descripcion del campo</param>
    ''' <param name="TipoCampoxx">Tipo de campo SAPbobsCOM.BoFieldTypes</param>
    ''' <param name="SubtipoCampoxx">Numérico: SAPbobsCOM.BoFldSubTypes  Texto:SAPbobsCOM.BoFldSubTypes</param>
    ''' <param name="ValidValuesxx">Array de valores validos</param>
    ''' <param name="ValidDescriptionxx">Array de descripcion de los valores validos</param>
    ''' <param name="DefaultValuexx">Valor por defecto</param>
    ''' <param name="MandatoryxxXX">SAPbobsCOM.BoYesNoEnum Valor Obligatorio</param>
    ''' <param name="LinkedTablexx">Nombre de tabla a vincular</param>
    Public Sub CreaCampos(ByVal NombreTablaxx As String, ByVal NombreCampoxx As String, ByVal DescripcionCampoxx As String, ByVal TipoCampoxx As Object, ByVal SubtipoCampoxx As Object,
                          ByVal MandatoryxxXX As Object,
                          Optional ByVal ValidValuesxx() As String = Nothing,
                          Optional ByVal ValidDescriptionxx() As String = Nothing,
                          Optional ByVal DefaultValuexx As String = "",
                          Optional ByVal LinkedTablexx As String = "")

        Dim lRetCode As Integer

        Dim oFieldsMD As Object = Nothing

        Dim sErrMsg As String = ""
        Dim lRs_resultados As Object = Nothing
        Dim ls_respuesta As String

        Try
            ''''''''''''''''''
            'Inicio del Update

            ls_respuesta = getCampoID(NombreTablaxx, NombreCampoxx)
            ' Only an existing field is updated. If it is not found, no Update runs and lRetCode
            ' stays 0, so the success branch below is taken.
            If ls_respuesta <> "" Then
                'Recupera el directorio base de datos
                oFieldsMD = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                ' The ID text from getCampoID must convert with CInt; it is the field number
                ' within NombreTablaxx.
                oFieldsMD.GetByKey(NombreTablaxx, CInt(ls_respuesta))

                oFieldsMD.TableName = NombreTablaxx
                oFieldsMD.Name = NombreCampoxx
                oFieldsMD.Description = DescripcionCampoxx
                oFieldsMD.Type = TipoCampoxx

                ' SubType is set only for Float, Date and Alpha; a Memo field keeps the subtype it
                ' was loaded with.
                If TipoCampoxx = SAPbobsCOM.BoFieldTypes.db_Float Then
                    oFieldsMD.SubType = SubtipoCampoxx
                End If

                If TipoCampoxx = SAPbobsCOM.BoFieldTypes.db_Date Then
                    oFieldsMD.SubType = SubtipoCampoxx
                End If

                If TipoCampoxx = SAPbobsCOM.BoFieldTypes.db_Alpha Then
                    oFieldsMD.SubType = SubtipoCampoxx
                End If

                'Memo? no necesita Subtipo

                If LinkedTablexx <> "" Then
                    oFieldsMD.LinkedTable = LinkedTablexx
                Else

                    'Definir valores validos y valor por defecto si el campo no esta vinculado a tabla existente
                    If Not ValidValuesxx Is Nothing Then


                        oFieldsMD.ValidValues.Delete()
                        ' ValidDescriptionxx is read by the same index, so when given it must have
                        ' at least as many items as ValidValuesxx.
                        For i As Integer = 0 To ValidValuesxx.Length - 1
                            ' Without descriptions, each value also serves as its own description.
                            If ValidDescriptionxx Is Nothing Then
                                oFieldsMD.ValidValues.Description = ValidValuesxx(i)
                            Else
                                oFieldsMD.ValidValues.Description = ValidDescriptionxx(i)
                            End If

                            oFieldsMD.ValidValues.Value = ValidValuesxx(i)
                            oFieldsMD.ValidValues.Add()
                        Next
                    End If


                    If DefaultValuexx <> "" Then
                        oFieldsMD.DefaultValue = DefaultValuexx
                    End If

                    ' Mandatory is written only for tYES; any other input leaves the flag as
                    ' loaded by GetByKey.
                    If MandatoryxxXX = SAPbobsCOM.BoYesNoEnum.tYES Then
                        oFieldsMD.Mandatory = MandatoryxxXX
                    End If

                End If


                lRetCode = oFieldsMD.Update
            End If

            'Fin del Update
            ''''''''''''''''''

            If lRetCode <> 0 Then
                fCompany.GetLastError(lRetCode, sErrMsg)
                If mostrarMensajesError Then
                    fPappl.StatusBar.SetText("Campo " & NombreCampoxx & ": " & sErrMsg, BoMessageTime.bmt_Medium, BoStatusBarMessageType.smt_Error)
                End If
            Else
                If mostrarMensajesExito Then
                    fPappl.StatusBar.SetText("Campo " & NombreCampoxx & ": Creado con éxito", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If

            End If

            Marshal.ReleaseComObject(oFieldsMD)
            oFieldsMD = Nothing
            GC.Collect()


        Catch ex As Exception


        Finally

            ' Run a standard cleanup and collection.
            LiberarObjeto(lRs_resultados)
            LiberarObjeto(oFieldsMD)


        End Try

    End Sub

    ''' <summary>
    ''' Crear claves de la tabla virtual
    ''' </summary>
    ''' <param name="KeyNamexx">Nombre de la llave a crear</param>
    ''' <param name="TableNamexx">Nombre de la tabla</param>
    ''' <param name="AliasesColumnasxx">Alias de las columnas que contendran la llave</param>
    ''' <param name="Uniquexx">SAPbobsCOM.BoYesNoEnum</param>
    Public Sub CreaClave(ByVal KeyNamexx As String, ByVal TableNamexx As String, ByVal AliasesColumnasxx() As String, ByVal Uniquexx As Object)

        Try

            Dim oUserKeysMD As Object = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserKeys)

            ' Errors from the key setup are swallowed, and the metadata object is released in
            ' Finally either way.
            Try

                Dim i As Integer = 0
                Dim sErrMsg As String = ""

                oUserKeysMD.KeyName = KeyNamexx
                oUserKeysMD.TableName = TableNamexx
                oUserKeysMD.Unique = Uniquexx

                ' Add is called only between aliases, so the last alias fills the current element
                ' without appending an empty one. For example, 3 aliases give 2 Add calls.
                For i = 0 To AliasesColumnasxx.Length - 1
                    oUserKeysMD.Elements.ColumnAlias = AliasesColumnasxx(i)

                    If i < AliasesColumnasxx.Length - 1 Then
                        oUserKeysMD.Elements.Add()
                    End If
                Next

                ' i is reused to hold the Add return code; 0 means the key was created.
                i = oUserKeysMD.Add

                If i <> 0 Then
                    sErrMsg = fCompany.GetLastErrorDescription
                End If


            Catch ex As Exception

            Finally

                LiberarObjeto(oUserKeysMD)

            End Try

        Catch

        End Try
    End Sub

    Public Sub creaQuery(ByVal NombreQueryxxx As String, ByVal Queryxxx As String, ByVal GrupoQueryxxx As String, Optional ByVal boBorraQueryAntes As Boolean = False)

        Dim oUsrQueries As Object
        Dim lErrCode As Integer
        Dim sErrMsg As String

        Try

            ' When requested, the delete step runs before the new query is added.
            If boBorraQueryAntes Then
                EliminarQuery(GrupoQueryxxx, "YYYYYYYYYYYYYYYYYYYY")
            End If

            sErrMsg = ""
            oUsrQueries = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserQueries)

            oUsrQueries.Query = Queryxxx
            ' The category is looked up by group name, so GrupoQueryxxx must name an existing
            ' query category.
            oUsrQueries.QueryCategory = getIdQueryCat(GrupoQueryxxx)
            oUsrQueries.QueryDescription = NombreQueryxxx

            lErrCode = oUsrQueries.Add
            If lErrCode <> 0 Then
                fCompany.GetLastError(lErrCode, sErrMsg)
            End If


            LiberarObjeto(oUsrQueries)

        Catch ex As Exception
        End Try

    End Sub

#End Region

#End Region

End Class
