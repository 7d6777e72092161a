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

            ' DbServerType dst_HANADB takes the branch with quoted identifiers qualified by the
            ' CompanyDB schema; every other server type uses plain identifiers on CUFD.
            If (fCompany.DbServerType = BoDataServerTypes.dst_HANADB) Then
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
            liberarObjeto(lRs_resultados)

        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("FUN_CreaCampos_checkCampoBD_Catch, Query: " & ls_consulta, "FuncionesB1")
            Utilitario.Util_Log.Escribir_Log("FUN_CreaCampos_checkCampoBD_Catch, Nombre Tabla: " & gs_nombre_Tabla & "- Nombre Campo: " & gs_alias_Campo & "-Error: " & ex.Message, "FuncionesB1")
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

            If (fCompany.DbServerType = BoDataServerTypes.dst_HANADB) Then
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

            liberarObjeto(lRs_resultados)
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
    ''' <param name="NombreTabla"> Nombre de la tabla donde se creara el campo</param>
    ''' <param name="NombreCampo">Nombre del campo a crear</param>
    ''' <param name="DescripcionCampo">Descripcion del campo</param>
    ''' <param name="TipoCampo">Tipo de campo SAPbobsCOM.BoFieldTypes</param>
    ''' <param name="SubtipoCampo">Numérico: SAPbobsCOM.BoFldSubTypes  Texto:SAPbobsCOM.BoFldSubTypes</param>
    ''' <param name="ValidValues">Array de valores validos</param>
    ''' <param name="ValidDescription">Array de descripcion de los valores validos</param>
    ''' <param name="DefaultValue">Valor por defecto</param>
    ''' <param name="Mandatory">SAPbobsCOM.BoYesNoEnum Valor Obligatorio</param>
    ''' <param name="LinkedTable">Nombre de tabla a vincular</param>
    Public Sub CreaCampos(ByVal NombreTabla As String, ByVal NombreCampo As String, ByVal DescripcionCampo As String, ByVal TipoCampo As Object, ByVal SubtipoCampo As Object,
                          ByVal Mandatory As Object,
                          Optional ByVal ValidValues() As String = Nothing,
                          Optional ByVal ValidDescription() As String = Nothing,
                          Optional ByVal DefaultValue As String = "",
                          Optional ByVal LinkedTable As String = "")

        Dim lRetCode As Integer

        Dim oFieldsMD As Object = Nothing

        Dim sErrMsg As String = ""
        Dim lRs_resultados As Object = Nothing
        Dim ls_respuesta As String

        Try
            ''''''''''''''''''
            'Inicio del Update

            ls_respuesta = getCampoID(NombreTabla, NombreCampo)
            ' Only an existing field is updated. If it is not found, no Update runs and lRetCode
            ' stays 0, so the success branch below is taken.
            If ls_respuesta <> "" Then
                'Recupera el directorio base de datos
                oFieldsMD = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                ' The ID text from getCampoID must convert with CInt; it is the field number
                ' within NombreTabla.
                oFieldsMD.GetByKey(NombreTabla, CInt(ls_respuesta))

                oFieldsMD.TableName = NombreTabla
                oFieldsMD.Name = NombreCampo
                oFieldsMD.Description = DescripcionCampo
                oFieldsMD.Type = TipoCampo

                ' SubType is set only for Float, Date and Alpha; a Memo field keeps the subtype it
                ' was loaded with.
                If TipoCampo = SAPbobsCOM.BoFieldTypes.db_Float Then
                    oFieldsMD.SubType = SubtipoCampo
                End If

                If TipoCampo = SAPbobsCOM.BoFieldTypes.db_Date Then
                    oFieldsMD.SubType = SubtipoCampo
                End If

                If TipoCampo = SAPbobsCOM.BoFieldTypes.db_Alpha Then
                    oFieldsMD.SubType = SubtipoCampo
                End If

                'Memo? no necesita Subtipo

                If LinkedTable <> "" Then
                    oFieldsMD.LinkedTable = LinkedTable
                Else

                    'Definir valores validos y valor por defecto si el campo no esta vinculado a tabla existente
                    If Not ValidValues Is Nothing Then


                        oFieldsMD.ValidValues.Delete()
                        ' ValidDescription is read by the same index, so when given it must have
                        ' at least as many items as ValidValues.
                        For i As Integer = 0 To ValidValues.Length - 1
                            ' Without descriptions, each value also serves as its own description.
                            If ValidDescription Is Nothing Then
                                oFieldsMD.ValidValues.Description = ValidValues(i)
                            Else
                                oFieldsMD.ValidValues.Description = ValidDescription(i)
                            End If

                            oFieldsMD.ValidValues.Value = ValidValues(i)
                            oFieldsMD.ValidValues.Add()
                        Next
                    End If


                    If DefaultValue <> "" Then
                        oFieldsMD.DefaultValue = DefaultValue
                    End If

                    ' Mandatory is written only for tYES; any other input leaves the flag as
                    ' loaded by GetByKey.
                    If Mandatory = SAPbobsCOM.BoYesNoEnum.tYES Then
                        oFieldsMD.Mandatory = Mandatory
                    End If

                End If


                lRetCode = oFieldsMD.Update
            End If

            'Fin del Update
            ''''''''''''''''''

            If lRetCode <> 0 Then
                fCompany.GetLastError(lRetCode, sErrMsg)
                If mostrarMensajesError Then
                    fPappl.StatusBar.SetText("Campo " & NombreCampo & ": " & sErrMsg, BoMessageTime.bmt_Medium, BoStatusBarMessageType.smt_Error)
                End If
            Else
                If mostrarMensajesExito Then
                    fPappl.StatusBar.SetText("Campo " & NombreCampo & ": Creado con éxito", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If

            End If

            Marshal.ReleaseComObject(oFieldsMD)
            oFieldsMD = Nothing
            GC.Collect()


        Catch ex As Exception


        Finally

            ' Run a standard cleanup and collection.
            liberarObjeto(lRs_resultados)
            liberarObjeto(oFieldsMD)


        End Try

    End Sub

    ''' <summary>
    ''' Crear claves de la tabla virtual
    ''' </summary>
    ''' <param name="KeyName">Nombre de la llave a crear</param>
    ''' <param name="TableName">Nombre de la tabla</param>
    ''' <param name="AliasesColumnas">Alias de las columnas que contendran la llave</param>
    ''' <param name="Unique">SAPbobsCOM.BoYesNoEnum</param>
    Public Sub CreaClave(ByVal KeyName As String, ByVal TableName As String, ByVal AliasesColumnas() As String, ByVal Unique As Object)

        Try

            Dim oUserKeysMD As Object = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserKeys)

            ' Errors from the key setup are swallowed, and the metadata object is released in
            ' Finally either way.
            Try

                Dim i As Integer = 0
                Dim sErrMsg As String = ""

                oUserKeysMD.KeyName = KeyName
                oUserKeysMD.TableName = TableName
                oUserKeysMD.Unique = Unique

                ' Add is called only between aliases, so the last alias fills the current element
                ' without appending an empty one. For example, 3 aliases give 2 Add calls.
                For i = 0 To AliasesColumnas.Length - 1
                    oUserKeysMD.Elements.ColumnAlias = AliasesColumnas(i)

                    If i < AliasesColumnas.Length - 1 Then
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

                liberarObjeto(oUserKeysMD)

            End Try

        Catch

        End Try
    End Sub

    Public Sub creaQuery(ByVal NombreQuery As String, ByVal Query As String, ByVal GrupoQuery As String, Optional ByVal boBorraQueryAntes As Boolean = False)

        Dim oUsrQueries As Object
        Dim lErrCode As Integer
        Dim sErrMsg As String

        Try

            ' When requested, the delete step runs before the new query is added.
            If boBorraQueryAntes Then
                EliminarQuery(GrupoQuery, "YYYYYYYYYYYYYYYYYYYY")
            End If

            sErrMsg = ""
            oUsrQueries = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserQueries)

            oUsrQueries.Query = Query
            ' The category is looked up by group name, so GrupoQuery must name an existing
            ' query category.
            oUsrQueries.QueryCategory = getIdQueryCat(GrupoQuery)
            oUsrQueries.QueryDescription = NombreQuery

            lErrCode = oUsrQueries.Add
            If lErrCode <> 0 Then
                fCompany.GetLastError(lErrCode, sErrMsg)
            End If


            liberarObjeto(oUsrQueries)

        Catch ex As Exception
        End Try

    End Sub

#End Region

#End Region

End Class
