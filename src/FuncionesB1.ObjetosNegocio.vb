Partial Public Class FuncionesB1

#Region "Business Objects"

    Public Sub createQuery(ByVal Sqlname As String, ByVal sql As String, ByVal queryCategoryName As String, ByVal compania As Object, Optional ByVal existeCategory As Boolean = False)
        Try
            If existeCategory Then
                createQueryCategory(queryCategoryName, compania, "YYYYYYYYYYYYYYYYYYYY")
            End If

            Dim err As String = ""
            Dim oItem As Object
            Dim ErrCode As Integer

            oItem = compania.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserQueries)
            oItem.Query = sql
            oItem.QueryCategory = getIdQueryCat2(queryCategoryName, compania)
            oItem.QueryDescription = Sqlname
            ErrCode = oItem.Add

            If ErrCode <> 0 Then
                compania.GetLastError(ErrCode, err)
                Utilitario.Util_Log.Escribir_Log("createQuery , Error: " & err, "FuncionesB1")
            End If

            ' This runs whether or not Add returned an error code.
            liberarObjeto(oItem)
        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("createQuery , Error: " & ex.Message, "FuncionesB1")
        End Try

    End Sub

    Public Sub createQueryCategory(ByVal QueryCategoryName As String, Optional ByVal permisos As String = "YYYYYYYYYYYYYYYYYYYY")
        Try
            ' The category is created only when the lookup returns -1, so repeated calls do not
            ' add duplicates.
            If getIdQueryCat(QueryCategoryName) = -1 Then
                Dim Category As Object
                Category = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQueryCategories)
                Category.Name = QueryCategoryName
                Category.Permissions = permisos
                Category.Add()
                liberarObjeto(Category)
            End If
        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("createQueryCategory , Error: " & ex.Message, "FuncionesB1")
        End Try
    End Sub

    ''' <summary>
    ''' This works like the overload above but uses the company object passed in compania instead of
    ''' fCompany.
    ''' </summary>
    Public Sub createQueryCategory(ByVal QueryCategoryName As String, ByVal compania As Object, Optional ByVal permisos As String = "YYYYYYYYYYYYYYYYYYYY")
        Try
            If getIdQueryCat2(QueryCategoryName, compania) = -1 Then
                Dim Category As Object
                Category = compania.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQueryCategories)
                Category.Name = QueryCategoryName
                Category.Permissions = permisos
                Category.Add()
                liberarObjeto(Category)
            End If
        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("createQueryCategory , Error: " & ex.Message, "FuncionesB1")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True whenever no exception is raised, even if Add reports a nonzero code. "-1" in
    ''' columnID means no column, so the search is set on the item itself.
    ''' </summary>
    Public Function createFormBusquedaFrmt(ByVal QueryName As String, ByVal descrip As String, ByVal ID_Formulario As String, ByVal idItem As String, Optional ByVal columnID As String = "-1", Optional ByVal refresh As Boolean = False, Optional ByVal fieldRefresh As String = "", Optional ByVal forceUpdate As Boolean = True) As Boolean
        Dim salida As Boolean = False
        Try
            createQuery(QueryName, descrip, grupoQueryBusqF, fCompany, True)
            Dim errcode As Integer = 0
            Dim oFormSearch As Object = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oFormattedSearches)
            Dim ok As Boolean = oFormSearch.GetByKey(getIdBusquedaF(ID_Formulario, idItem, columnID))
            ' An existing search is removed and re-added only when forceUpdate is set. Otherwise
            ' it is left as it is.
            If ok And forceUpdate Then
                errcode = oFormSearch.Remove
                ok = False
            End If

            liberarObjeto(oFormSearch)

            ' A new object is used so that the added record does not carry over the key or values
            ' of the one just loaded.
            If ok = False Then
                oFormSearch = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oFormattedSearches)
                oFormSearch.FormID = ID_Formulario
                oFormSearch.ItemID = idItem
                If columnID <> "-1" Then
                    oFormSearch.ColumnID = columnID
                End If

                oFormSearch.Action = SAPbobsCOM.BoFormattedSearchActionEnum.bofsaQuery

                oFormSearch.QueryID = getIdQuery(QueryName, getIdQueryCat(Me.grupoQueryBusqF))

                ' Auto-refresh is set only when both refresh is True and a field to watch is
                ' given. Otherwise refresh is turned off.
                If refresh And fieldRefresh <> "" Then
                    oFormSearch.Refresh = SAPbobsCOM.BoYesNoEnum.tYES
                    ' ByField is tYES for a plain item and tNO when the search is on a column.
                    If columnID = "-1" Then
                        oFormSearch.ByField = SAPbobsCOM.BoYesNoEnum.tYES
                    Else
                        oFormSearch.ByField = SAPbobsCOM.BoYesNoEnum.tNO
                    End If

                    oFormSearch.FieldID = fieldRefresh
                    oFormSearch.ForceRefresh = SAPbobsCOM.BoYesNoEnum.tYES
                Else
                    oFormSearch.Refresh = SAPbobsCOM.BoYesNoEnum.tNO
                End If

                errcode = oFormSearch.Add

                If errcode <> 0 Then
                    ' descrip is passed ByVal, so the error text written here does not reach the
                    ' caller.
                    fCompany.GetLastError(errcode, descrip)
                End If
                liberarObjeto(oFormSearch)
            End If

            salida = True
        Catch ex As Exception

        End Try
        Return salida
    End Function

    ''' <summary>
    ''' Sets up an active, normal-priority alert on the query every 1 minute, with one
    ''' internal-message recipient.
    ''' </summary>
    Public Sub createAlertManagement_Documents(ByVal nombre As String, ByVal idQueryID As Integer, Optional ByVal UserCode As Integer = 1)
        Dim oAlertMngPrams As Object
        Dim oRsult As Object
        Dim oDocs As Object
        Dim oLine As Object
        Dim servicioAlertas As System.Object

        servicioAlertas = fCompany.GetCompanyService().GetBusinessService(SAPbobsCOM.ServiceTypes.AlertManagementService)

        oAlertMngPrams = servicioAlertas.GetDataInterface(SAPbobsCOM.AlertManagementServiceDataInterfaces.atsdiAlertManagement)

        oAlertMngPrams.Name = nombre
        oAlertMngPrams.QueryID = idQueryID
        oAlertMngPrams.Active = SAPbobsCOM.BoYesNoEnum.tYES
        'To 'AlertManagementPriorityEnum
        oAlertMngPrams.Priority = SAPbobsCOM.AlertManagementPriorityEnum.atp_Normal
        'Set the frequency interval number
        oAlertMngPrams.FrequencyInterval = 1
        'Set the period 'AlertManagementFrequencyType
        oAlertMngPrams.FrequencyType = SAPbobsCOM.AlertManagementFrequencyType.atfi_Minutes
        'Set the documents link properties
        oDocs = oAlertMngPrams.AlertManagementDocuments
        oLine = oDocs.Add()
        oLine.UserCode = UserCode
        'Set send internal property
        oLine.SendInternal = SAPbobsCOM.BoYesNoEnum.tYES
        'Add
        oRsult = servicioAlertas.AddAlertManagement(oAlertMngPrams)
    End Sub

    ''' <summary>
    ''' Returns the user field object for the table and alias, or Nothing if it is not found or an
    ''' error occurs.
    ''' </summary>
    Public Function getCampo(ByVal tableID As String, ByVal AliasID As String) As Object
        Try
            Dim oRecordset As Object
            Dim FieldID As Integer
            Dim oItem As Object

            oRecordset = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            ' For server type dst_HANADB, CUFD is qualified with the company database name.
            If fCompany.DbServerType = BoDataServerTypes.dst_HANADB Then
                oRecordset.DoQuery("select ""FieldID"" from """ & fCompany.CompanyDB & """.CUFD where ""TableID"" = '" & Replace(tableID, "'", "''") & "' and ""AliasID"" = '" & Replace(AliasID, "'", "''") & "'")
            Else
                oRecordset.DoQuery("select ""FieldID"" from CUFD where ""TableID"" = '" + Replace(tableID, "'", "''") + "' and ""AliasID"" = '" + Replace(AliasID, "'", "''") + "'")
            End If

            FieldID = oRecordset.Fields.Item(0).Value.ToString

            oItem = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            oItem.GetByKey(tableID, FieldID)

            ' The name check confirms that GetByKey loaded the field that was asked for.
            If oItem.Name = AliasID Then
                getCampo = oItem
            Else
                getCampo = Nothing
            End If

        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("getCampo , Error: " + ex.Message, "FuncionesB1")
            getCampo = Nothing
        End Try
    End Function

#End Region

End Class
