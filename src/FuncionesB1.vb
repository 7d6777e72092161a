' Wraps a late-bound company object and UI application object, both stored by the constructor, to
' keep a setup user table of add-on versions and to load forms from XML files. ValidarVersion
' creates the @SS_SETUP table when its SS_VERS field is missing; otherwise it reads the newest
' stored version for the add-on and compares it with the running version. RegistrarVersion then
' adds a row with the new version and carries over the last licence value. Most methods catch
' their own exceptions and show them on the status bar only when mostrarMensajesError is True.
Partial Public Class FuncionesB1
#Region "Declaraciones Compartidas"
    ''' <summary>
    ''' fCompany supplies DbServerType, UserTables and GetLastError, and fPappl supplies MessageBox,
    ''' StatusBar and Forms; only the constructor sets them.
    ''' </summary>
    Private mCompany, fCompany, fPappl As Object
    Public Const VersionDeFunctions As String = "20150308"

    'Carpetas (formularios, reportes e imagenes)
    Private oForm As Object
    ''' <summary>
    ''' All three folder names are resolved under Application.StartupPath, and only
    ''' carpetaFormularios is read in this class, by CargarFormulario.
    ''' </summary>
    Public carpetaFormularios As String = "Forms"
    Public carpetaReportes As String = "Forms"
    Public carpetaImagenes As String = "Forms"

    'Parametros de la busqueda formateada
    Public grupoQueryBusqF As String = "Busquedas Formateadas"

    'Se crea nuevea variable para confirmar que no se manden a grabar los mensajes de error en el archivo log al momento de mostrar los errores
    Public mantenerLogErrores As Boolean = False
    Public mostrarMensajesExito As Boolean = False
    ''' <summary>
    ''' When False, exceptions caught in ValidarVersion, CreaTablaSetup and CargarFormulario are
    ''' dropped without any message; RegistrarVersion ignores this flag.
    ''' </summary>
    Public mostrarMensajesError As Boolean = False

    'Se crean nuevas variables de conexion a la base de datos para evitar errores con clases pequeñas
    Public BD As String = Nothing
    Public TipoServer As String = Nothing
    Public NombreAddon As String = ""
#End Region

    ''' <summary>
    ''' Both objects are stored without checks, and every other method depends on them.
    ''' </summary>
    Public Sub New(ByVal company As Object, ByVal application As Object)
        fCompany = company
        fPappl = application
    End Sub

#Region "Dispose objetos"
    ''' <summary>
    ''' objeto is passed ByVal, so setting it to Nothing clears only the local copy; the caller's
    ''' reference stays but points to a released object. A non-COM argument makes ReleaseComObject
    ''' throw, and that exception is only logged.
    ''' </summary>
    Public Sub liberarObjeto(objeto As Object)
        Try
            Runtime.InteropServices.Marshal.ReleaseComObject(objeto)
            objeto = Nothing
            GC.Collect()
        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("Release Catch:" & ex.Message, "FuncionesB1")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns True only when a stored version equals or exceeds versionAddon. It returns False
    ''' when the table had to be created, when no row exists for the add-on, when the stored version
    ''' is older, or when an error occurs.
    ''' </summary>
    Public Function ValidarVersion(ByVal addon As String, ByVal versionAddon As String) As Boolean
        Dim resultado As Boolean = False
        Try
            'Validamos inexistencia de la tabla para crearla
            If Not checkCampoBD("@SS_SETUP", "SS_VERS") Then
                CreaTablaUsuario("SS_SETUP", "Setup de AddOn's de WELREVEX", BoUTBTableType.bott_NoObject) ' Creamos la tabla de setup si no existe
            Else
                ' Recuperar la versión actual si ya esta instalado
                Dim rstEstructuras As Object
                ' HANA needs double-quoted identifiers while the other branch uses brackets; in
                ' both, single quotes in addon are doubled before being embedded.
                If fCompany.DbServerType = BoDataServerTypes.dst_HANADB Then
                    rstEstructuras = getRS("SELECT * FROM ""@SS_SETUP"" WHERE ""U_SS_ADDN"" = '" & Replace(addon, "'", "''") & "' ORDER BY ""U_SS_VERS"" DESC")
                Else
                    rstEstructuras = getRS("SELECT * FROM [@SS_SETUP] WHERE U_SS_ADDN = '" & Replace(addon, "'", "''") & "' ORDER BY U_SS_VERS DESC")
                End If

                If rstEstructuras.EoF Then
                    fPappl.MessageBox("Se creará la estructura de datos para el Add-On " & addon)
                Else
                    ' This is a plain string comparison on the first, highest row. For example,
                    ' stored "20150308" against "20150401" is smaller, so the update message shows
                    ' and the result stays False. Versions of unequal length compare by character,
                    ' so "9" counts as greater than "10".
                    If rstEstructuras.Fields.Item("U_SS_VERS").Value.ToString < versionAddon Then
                        fPappl.MessageBox("Se actualizará la estructura de datos para el Add-On " & addon & " de versión " & rstEstructuras.Fields.Item("U_SS_VERS").Value.ToString() & " a " & versionAddon)
                    ElseIf rstEstructuras.Fields.Item("U_SS_VERS").Value.ToString > versionAddon Then
                        fPappl.MessageBox("Se detectó una versión del Add-On " & addon & " más avanzada (" & rstEstructuras.Fields.Item("U_SS_VERS").Value.ToString() & ") instalada previamente. No se recomienda el uso de la versión que está intentando ejecutar (" & versionAddon & ")")
                        resultado = True
                    ElseIf rstEstructuras.Fields.Item("U_SS_VERS").Value.ToString = versionAddon Then
                        'Indicamos una estructura sin cambios
                        resultado = True
                    End If
                End If
                ' The recordset is released only on this branch, because the table-creation branch
                ' never opens one.
                liberarObjeto(rstEstructuras)
            End If

        Catch ex As Exception
            If mostrarMensajesError = True Then
                fPappl.StatusBar.SetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            End If
        End Try
        Return resultado
    End Function

    Public Sub CreaTablaSetup()
        Try
            If Not checkCampoBD("@SS_SETUP", "SS_VERS") Then
                CreaTablaUsuario("SS_SETUP", "Setup de AddOn's de EvtaRen", BoUTBTableType.bott_NoObject) ' Creamos la tabla de setup si no existe
            End If
        Catch ex As Exception
            If mostrarMensajesError = True Then
                fPappl.StatusBar.SetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            End If
        End Try
    End Sub

    Public Sub RegistrarVersion(addon As String, versionAddon As String)
        Dim codigoError As Integer = 0
        Dim mensajeError As String = ""
        Dim tablaSetup As Object

        Try
            tablaSetup = fCompany.UserTables.Item("SS_SETUP")
            tablaSetup.Code = SiguienteCodigo("Code", "@SS_SETUP", "", 1)
            tablaSetup.Name = SiguienteCodigo("Code", "@SS_SETUP", "", 1)
            tablaSetup.UserFields.Fields.Item("U_SS_ADDN").Value = addon
            tablaSetup.UserFields.Fields.Item("U_SS_VERS").Value = versionAddon
            Dim consulta As String = ""
            If fCompany.DbServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB Then
                ' Takes the licence from the row with the highest Code for this add-on, so the
                ' licence carries over to the new row.
                consulta = "SELECT TOP 1  ""U_SS_LICEN"" FROM ""@SS_SETUP"" WHERE ""U_SS_ADDN"" = '" & Replace(addon, "'", "''") & "' ORDER BY ""Code"" DESC"
            Else
                consulta = "SELECT TOP 1  U_SS_LICEN FROM ""@SS_SETUP"" WHERE U_SS_ADDN = '" & Replace(addon, "'", "''") & "' ORDER BY Code DESC"
            End If
            Dim licencia As String = getRSvalue(consulta, "U_SS_LICEN", "")
            ' An empty result, which is also the default when no row is found, leaves U_SS_LICEN
            ' unset.
            If licencia <> "" Then
                tablaSetup.UserFields.Fields.Item("U_SS_LICEN").Value = licencia
            End If
            tablaSetup.Add()
            ' The outcome of Add is read through GetLastError, and a nonzero code selects the
            ' error message.
            fCompany.GetLastError(codigoError, mensajeError)
            If codigoError <> 0 Then
                fPappl.StatusBar.SetText(addon & " Error al ingresar configuracion previa: " & mensajeError, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Else
                fPappl.StatusBar.SetText(addon & "  Configuracion previa Ingresada", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If
        Catch ex As Exception
            ' Exceptions here always appear in a MsgBox, whatever mostrarMensajesError holds.
            MsgBox(ex.Message)
        Finally
            ' The user table object is only dropped here, never passed to liberarObjeto.
            tablaSetup = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Carga un menu objetivo, remplazando el ex
    ''' </summary>
    ''' <param name="nombreFormulario">Menu a reemplazar</param>
    ''' <remarks></remarks>
    Public Sub CargarFormulario(nombreFormulario As String, Optional cerrar As Boolean = False)
        Try
            ' With cerrar True, the open form is closed by name and no file is read.
            If cerrar = True Then
                fPappl.Forms.Item(nombreFormulario).Close()
            Else
                'Carga de menu XML
                Dim documentoXml As New Xml.XmlDocument()
                ' With no resolver, Load resolves no external DTDs or entities referenced by the
                ' .srf file.
                documentoXml.XmlResolver = Nothing
                Dim rutaArchivo As String
                ' For example, "Pedidos" resolves to StartupPath\Forms\Pedidos.srf.
                rutaArchivo = Application.StartupPath & "\" & carpetaFormularios & "\" & nombreFormulario & ".srf"
                documentoXml.Load(rutaArchivo)
                fPappl.LoadBatchActions(documentoXml.InnerXml)
            End If

        Catch ex As Exception
            If mostrarMensajesError = True Then
                fPappl.StatusBar.SetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            End If
            ' After any failure, the form is closed if EstaAbierto reports it open, so a partly
            ' loaded form is not left on screen. On the cerrar path, this means a second Close
            ' attempt.
            If EstaAbierto(nombreFormulario, TipoObjeto.Usuario) Then fPappl.Forms.Item(nombreFormulario).Close()
        End Try
    End Sub

End Class
