' These routines manage report layouts and user-defined database objects through the fCompany
' connection. ImportarLayout reads a layout XML from StartupPath\carpetaReportes and adds it only
' when no RDOC row has that name; it can then copy the query text of a saved query with the same
' name. ExportarLayout writes a layout, looked up by its code, to a file in that same folder.
' CreaTablaUsuario and CreaCampoUsuario create a user table or a user field unless it already
' exists. Each routine releases the COM objects it obtains and writes failures to Util_Log instead
' of throwing, so callers receive no error result.
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class FuncionesB1


    Public Sub ImportarLayout(ByVal nombreLayout As String, Optional ByVal actualizarQuery As Boolean = False)
        '=============================================================
        'Objetivo: Agrega los layout a la ruta nueva específica
        'Procedimiento: Se encarga de agregarlos por tabla.
        'Fecha de creación: 03/05/2022
        'Última modificación: 05/05/2022
        '5/05/22 - Se cambia la lógica al momento de reemplazar los layouts de ruta.
        '=============================================================
        Try

            ' The file path is built by plain concatenation, so a layout named "Factura" is read
            ' from StartupPath\<carpetaReportes>\Factura.xml.
            Dim rutaArchivo As String = Application.StartupPath + "\" + carpetaReportes + "\" + nombreLayout + ".xml"

            Dim ServicioCompania, ServicioLayouts, Layout, LayoutXML

            ServicioCompania = fCompany.GetCompanyService

            ServicioLayouts = ServicioCompania.GetBusinessService(SAPbobsCOM.ServiceTypes.ReportLayoutsService)

            'Esta parte es la que cambia respecto a la rutina del ejemplo
            Dim rset As Object = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

            ' Single quotes in the name are doubled before it goes into the SQL text, so Rep'A is
            ' sent as 'Rep''A'; only EoF is read from the result.
            rset.DoQuery("select DocName as total from rdoc where DocName = '" & Replace(nombreLayout, "'", "''") & "'")

            ' EoF means no layout with this DocName exists, so a layout is added only once per
            ' name and an existing one is never replaced or updated from the file.
            If rset.EoF Then

                ' The file is read from StartupPath\carpetaReportes\<nombreLayout>.xml. This is
                ' the same path ExportarLayout writes to, but ExportarLayout names the file by layout
                ' code, so both routines line up only when the name and the code match.
                LayoutXML = ServicioLayouts.GetDataInterfaceFromXMLFile(rutaArchivo)

                ' AddReportLayout receives the data interface that was filled from the XML file.
                Layout = ServicioLayouts.AddReportLayout(LayoutXML)

                ' The layout and its XML interface are released only inside this branch, because
                ' they are created only here.
                Marshal.ReleaseComObject(Layout)
                Layout = Nothing

                Marshal.ReleaseComObject(LayoutXML)
                LayoutXML = Nothing

            End If

            liberarObjeto(rset)
            rset = Nothing

            Marshal.ReleaseComObject(ServicioCompania)
            ServicioCompania = Nothing

            Marshal.ReleaseComObject(ServicioLayouts)
            ServicioLayouts = Nothing


            ' Collection runs after all explicit releases so the released COM wrappers can be
            ' reclaimed.
            GC.Collect()
            ' This update is outside the EoF branch, so it also runs for layouts that already
            ' existed. The join copies QString from the OUQR row whose QName equals the layout's
            ' DocName; if there is no such query, no row matches and nothing changes.
            If actualizarQuery Then
                Dim consulta As String =
                    "UPDATE rdoc SET RDOC.QString = OUQR.QString FROM RDOC INNER JOIN OUQR ON RDOC.DocName = OUQR.QName WHERE DocName = '" & Replace(nombreLayout, "'", "''") & "'"
                Dim resultado As Object = getRS(consulta)
                liberarObjeto(resultado)
            End If

        Catch ex As Exception
            ' Any exception, including a missing or invalid XML file, is logged with the layout
            ' name and not rethrown.
            Utilitario.Util_Log.Escribir_Log("ImportarLayout , Layout: " & nombreLayout & " - Error: " & ex.Message, "FuncionesB1")
        End Try


    End Sub

    ''' <summary>
    ''' Reads one layout by its code and saves it as &lt;codigoLayout&gt;.xml in the folder that
    ''' ImportarLayout reads from; errors are only logged.
    ''' </summary>
    Public Sub ExportarLayout(ByVal codigoLayout As String)
        '' =============================================================
        ''  Objetivo: Obtiene un layout específico y crea su archivo .xml en el Workspace
        ''  Procedimiento: Se envia el código del layout como parámetro y este se crea en la carpeta Workspace
        ''  Fecha de creación: 03/05/2022
        ''  Última modificación: 05/05/2022
        '' =============================================================
        Try

            Dim ServicioCompania, ServicioLayouts, LayoutParams, Layout

            ServicioCompania = fCompany.GetCompanyService

            ServicioLayouts = ServicioCompania.GetBusinessService(SAPbobsCOM.ServiceTypes.ReportLayoutsService)

            ''Esta parte es la que cambia respecto a la rutina del ejemplo

            LayoutParams = ServicioLayouts.GetDataInterface(SAPbobsCOM.ReportLayoutsServiceDataInterfaces.rlsdiReportLayoutParams)


            ' The lookup uses the layout code, and the same code becomes the file name.
            LayoutParams.LayoutCode = codigoLayout

            Layout = ServicioLayouts.GetReportLayout(LayoutParams)

            Dim rutaArchivo As String = ""

            rutaArchivo = Application.StartupPath + "\" + carpetaReportes + "\" + codigoLayout + ".xml"

            Layout.ToXMLFile(rutaArchivo)

            ' Objects are released in the reverse order from the one in which they were obtained.
            liberarObjeto(Layout)
            liberarObjeto(LayoutParams)
            liberarObjeto(ServicioLayouts)
            liberarObjeto(ServicioCompania)

        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("ExportarLayout , Layout: " & codigoLayout & " - Error: " & ex.Message, "FuncionesB1")
        End Try


    End Sub

    ''' <summary>
    ''' Creates a user table only when it is not found. The descripcionTabla parameter becomes the
    ''' table description, and tipoTabla is passed unchanged to TableType.
    ''' </summary>
    Public Sub CreaTablaUsuario(ByVal nombreTabla As String, ByVal descripcionTabla As String, ByVal tipoTabla As Object)
        '' =============================================================
        ''  Objetivo: Crea las tablas de usuario.
        ''  Procedimiento: Se envia el código y el nombre  de la tabla
        ''  Fecha de creación: 31/01/2022
        '' =============================================================
        Dim contadorErrores As Integer, tablasUsuario, existeTabla
        Try
            contadorErrores = 0
            tablasUsuario = Nothing
            tablasUsuario =
                fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
            ' GetByKey is true when the table already exists; a separate, fresh object is then
            ' used for the Add, so the lookup object's state is not reused.
            existeTabla = tablasUsuario.GetByKey(nombreTabla)

            If Not existeTabla Then
                Dim tablaNueva As Object =
                    fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
                tablaNueva.TableName = nombreTabla
                tablaNueva.TableDescription = descripcionTabla
                tablaNueva.TableType = tipoTabla

                Dim codigoError As Integer = 0
                Dim mensajeError As String = ""
                ' Add returns 0 on success. Any other value makes GetLastError fill in the code
                ' and the message that are written to the log.
                codigoError = tablaNueva.Add
                If codigoError <> 0 Then
                    contadorErrores += 1
                    fCompany.GetLastError(codigoError, mensajeError)
                    Utilitario.Util_Log.Escribir_Log("FUN_CreaTablas, Nombre Tabla: " & nombreTabla & "- Descripcion Tabla: " &
                                                     descripcionTabla & "-Error: " & mensajeError, "FuncionesB1")
                Else
                    ' The status bar confirms success only when mostrarMensajesExito is set;
                    ' failures go only to the log.
                    If mostrarMensajesExito Then fPappl.StatusBar.SetText("Tabla " & nombreTabla & " creada con �xito",
                                                                    SAPbouiCOM.BoMessageTime.bmt_Short,
                                                                    SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If
                liberarObjeto(tablaNueva)
            End If

            liberarObjeto(tablasUsuario)


        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("FUN_CreaTablas_Catch, " & nombreTabla & "-" & descripcionTabla & "-Error: " & ex.Message, "FuncionesB1")
        End Try
    End Sub

    ''' <summary>
    ''' Creates one user field unless checkCampoBD already finds it. A linked table takes precedence
    ''' over the valid values, the default value and the mandatory flag.
    ''' </summary>
    Public Sub CreaCampoUsuario(ByVal nombreTabla As String, ByVal nombreCampo As String, ByVal descripcionCampo As String,
                      ByVal tipoCampo As Object, ByVal subTipoCampo As Object, ByVal obligatorio As Object,
                      Optional ByVal valoresValidos() As String = Nothing, Optional ByVal descripcionesValidas() As String = Nothing,
                      Optional ByVal valorDefecto As String = "", Optional ByVal tablaVinculada As String = "")
        '' =============================================================
        ''  Objetivo: Crea campos de usuario.
        ''  Procedimiento: Se envia el código y el nombre  de la tabla
        ''  Fecha de creación: 31/01/2022
        '' =============================================================

        Try
            ' Nothing is done when checkCampoBD reports the field as present, so calling this again for
            ' the same field has no effect.
            If Not checkCampoBD(nombreTabla, nombreCampo) Then
                Dim campoUsuario As Object
                campoUsuario =
                    fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

                campoUsuario.TableName = nombreTabla
                campoUsuario.Name = nombreCampo
                campoUsuario.Description = descripcionCampo
                campoUsuario.Type = tipoCampo
                ' SubType is applied only for float, date and alpha fields; for any other field
                ' type, subTipoCampo is ignored.
                If tipoCampo = SAPbobsCOM.BoFieldTypes.db_Float Then
                    campoUsuario.SubType = subTipoCampo
                End If

                If tipoCampo = SAPbobsCOM.BoFieldTypes.db_Date Then
                    campoUsuario.SubType = subTipoCampo
                End If
                If tipoCampo = SAPbobsCOM.BoFieldTypes.db_Alpha Then
                    campoUsuario.SubType = subTipoCampo
                End If


                ' A non-empty tablaVinculada skips the whole Else block, so any valid values,
                ' default or mandatory setting that were passed in are not applied.
                If tablaVinculada <> "" Then 'Llave foránea/ tabla vinculada

                    campoUsuario.LinkedTable = tablaVinculada
                Else

                    'Verificacion Arreglo de valores
                    If Not valoresValidos Is Nothing Then

                        ' Descriptions are taken from the parallel array at the same index. With
                        ' values {"A","B"} and no descriptions, each description repeats its value
                        ' (A/A, B/B). A description array shorter than the value array raises an
                        ' exception, which is logged, and the field is not added.
                        For i = 0 To valoresValidos.Length - 1
                            If descripcionesValidas Is Nothing Then
                                campoUsuario.ValidValues.Description = valoresValidos(i)
                            Else
                                campoUsuario.ValidValues.Description = descripcionesValidas(i)
                            End If

                            campoUsuario.ValidValues.Value = valoresValidos(i)
                            ' Each pair is added inside the loop, so every value in the array
                            ' becomes one valid value.
                            campoUsuario.ValidValues.Add()
                        Next
                    End If

                    'Verifica valor por defecto
                    If valorDefecto <> "" Then
                        campoUsuario.DefaultValue = valorDefecto
                    End If

                    'Verifica campo obligatorio
                    If obligatorio = SAPbobsCOM.BoYesNoEnum.tYES Then
                        campoUsuario.Mandatory = obligatorio
                    End If
                End If

                Dim codigoError As Integer = 0
                Dim mensajeError As String = ""
                ' A non-zero return means the field was not created; the error text is then taken
                ' from the company's last error.
                codigoError = campoUsuario.Add()

                If codigoError <> 0 Then

                    fCompany.GetLastError(codigoError, mensajeError)
                    Utilitario.Util_Log.Escribir_Log(
                        "FUN_CreaCampos, Nombre Tabla: " & nombreTabla & "- Nombre Campo: " & nombreCampo & "- Descripcion Campo: " &
                        descripcionCampo & "-Error: " & mensajeError, "FuncionesB1")
                Else
                    If mostrarMensajesExito Then fPappl.StatusBar.SetText("Campo " & nombreCampo & ": Creado con �xito",
                                                                    SAPbouiCOM.BoMessageTime.bmt_Short,
                                                                    SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If

                ' The field object is released and collected whether Add succeeded or failed.
                Marshal.ReleaseComObject(campoUsuario)

                campoUsuario = Nothing
                GC.Collect()

            End If
        Catch ex As Exception
            ' Any exception, including one from checkCampoBD, is logged with the table, the field
            ' and the description, and is not rethrown.
            Utilitario.Util_Log.Escribir_Log("FUN_CreaCampos_Catch, Nombre Tabla: " & nombreTabla & "- Nombre Campo: " & nombreCampo & "- Descripcion Campo: " & descripcionCampo & "-Error: " & ex.Message, "FuncionesB1")

        End Try
    End Sub

End Class
