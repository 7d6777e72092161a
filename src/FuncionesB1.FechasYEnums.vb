' Wraps SAP Business One calls made through fCompany (DI API) and fPappl (UI API). The date
' helpers hand the conversion to the bridge business object and read the first field of the
' recordset it returns. They report success through the Boolean result, and the converted value
' comes back through the ByRef argument. VincularCampo resolves a user field's ID with getCampoID
' and loads that field by table and ID. It then points the field at a linked table or UDO chosen
' by TipoVinculo, saves it, and reports the outcome on the status bar when the mostrar flags
' allow.
Partial Public Class FuncionesB1

#Region " - Class Options - "
    ' ----------------------------------------------------------------------------------------------------
    ' Description  : Convertir String a Fecha y Formatos de Fecha
    ' ----------------------------------------------------------------------------------------------------
#Region " - StringToDate - "
    ' Convertir string de tipo "20120101" a fecha del tipo DateTime
    Public Function StringToDate(ByVal sFecha As String, ByRef dFecha As Date) As Boolean
        Dim oBridge As Object
        Dim oRecordset As Object

        Try
            oBridge = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)
            oRecordset = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

            ' The bridge returns a recordset; field 0 of its current row holds the parsed date,
            ' which Convert.ToDateTime turns into a Date.
            dFecha = Convert.ToDateTime(oBridge.Format_StringToDate(sFecha).Fields.Item(0).Value)

            System.Runtime.InteropServices.Marshal.ReleaseComObject(oBridge)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oRecordset)

            StringToDate = True
        Catch ex As Exception
            ' Any exception lands here, so False is the only failure signal; dFecha keeps the
            ' caller's value if the failure came before the assignment.
            StringToDate = False
        End Try
    End Function
#End Region

#Region " - DateToString - "
    ' Convertir date a tipo string 
    Public Function DateToString(ByVal dFecha As Date, ByRef sFecha As String) As Boolean
        Dim oBridge As Object
        Dim oRecordset As Object

        Try
            oBridge = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)
            oRecordset = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

            ' Same recordset pattern as StringToDate, with field 0 holding the formatted text.
            sFecha = CStr(oBridge.Format_DateToString(dFecha).Fields.Item(0).Value)

            System.Runtime.InteropServices.Marshal.ReleaseComObject(oBridge)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oRecordset)

            DateToString = True
        Catch ex As Exception
            DateToString = False
        End Try
    End Function
#End Region
#End Region

    ' Devuelve los objetos seleccionados en un ChooseFromList
    Public Function ObtenerSeleccionCFL(ByRef pVal As Object, ByVal oForm As Object) As Object
        Dim oCFL As Object
        Dim sCFL_ID As String = pVal.ChooseFromListUID
        oCFL = oForm.ChooseFromLists.Item(sCFL_ID)
        Return pVal.SelectedObjects
    End Function

    Public Sub VincularCampo(ByVal sTabla As String, ByVal sCampo As String, ByVal sVinculo As String, ByVal tipo As TipoVinculo)
        Dim oAux As Object = Nothing
        Dim lRetCode As Integer = 0
        Dim sErrMsg As String = ""
        Dim oUserFields As Object = Nothing

        Try
            ' Traigo FieldID del campo en determinada tabla
            Dim sFieldID As String = getCampoID(sTabla, sCampo)

            ' Si hay elemento, creo objeto de campo y traigo datos
            If sFieldID <> "" Then
                oUserFields = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

                ' Busco campo y lo actualizo a campo asociado
                If oUserFields.GetByKey(sTabla, CInt(sFieldID)) Then
                    ' A tipo outside the two enum members leaves both links untouched but still
                    ' calls Update.
                    If tipo = TipoVinculo.TipoTabla Then
                        oUserFields.LinkedTable = sVinculo
                    ElseIf tipo = TipoVinculo.TipoUdo Then
                        oUserFields.LinkedUDO = sVinculo
                    End If

                    ' Update returns 0 on success; a nonzero code is turned into text below
                    ' through GetLastError.
                    lRetCode = oUserFields.Update()
                End If
            End If

            ' Muestro mensaje de error al alterar campo
            If lRetCode <> 0 Then
                ' Traigo ultimo mensaje de error
                fCompany.GetLastError(lRetCode, sErrMsg)

                ' Errors reach the status bar only when mostrarMensajesError is set; otherwise
                ' nothing is shown.
                If mostrarMensajesError Then
                    fPappl.StatusBar.SetText("Campo " & sCampo & ": " & sErrMsg, BoMessageTime.bmt_Medium, BoStatusBarMessageType.smt_Error)
                End If
            Else
                ' lRetCode stays 0 when no field ID is found or GetByKey fails, so those cases
                ' also take this success branch.
                If mostrarMensajesExito Then
                    fPappl.StatusBar.SetText("Campo " & sCampo & ": Creado con �xito", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If
            End If

            System.Runtime.InteropServices.Marshal.ReleaseComObject(oUserFields)
            oUserFields = Nothing

            System.GC.Collect()
        Catch ex As Exception
            ' Exceptions are only logged with the method name; the caller receives no failure
            ' signal.
            Utilitario.Util_Log.Escribir_Log("VincularCampo , Error: " & ex.Message, "FuncionesB1")
        Finally
            ' Runs on both paths; after a normal run oUserFields is already Nothing here.
            liberarObjeto(oAux)
            liberarObjeto(oUserFields)
        End Try
    End Sub

    Public Enum CampoCuenta As Integer
        AcctCode = 0
        AcctName = 1
        FormatCode = 2
        SegmentedCode = 3
    End Enum

    Public Enum TipoObjeto As Integer
        Standard = 1
        Usuario = 2
    End Enum

    ''' <summary>
    ''' In VincularCampo, TipoTabla sets LinkedTable and TipoUdo sets LinkedUDO.
    ''' </summary>
    Public Enum TipoVinculo As Integer
        TipoTabla = 0
        TipoUdo = 1
    End Enum

    ''' <summary>
    ''' Values are explicit and start at 1, so each member keeps its integer if members are
    ''' reordered.
    ''' </summary>
    Public Enum TipoDocumento As Integer
        FacturaReserva = 1
        FacturaInmediata = 2
        NotaDebito = 3
        Cotizacion = 4
        NotaCredito = 5
        DocumentoPreliminar = 6
    End Enum

End Class
