' Gathers connection and helper routines used by the rest of the add-on. ConnectCompany creates a
' late-bound DI API company object, stores it in mCompany and connects it. OpenExcel and
' PrepareExcelQuery open spreadsheets through ADO so callers can run SQL-style queries against
' them. The remaining helpers read from the UI application held in fPappl or write through
' fCompany. These include language detection, Yes/No prompts, finding the selected form, logging,
' seeding a service-configuration record and formatting ODBC dates.
Partial Public Class FuncionesB1

#Region "Conexion"

    ''' <summary>
    ''' The return type is Object because three kinds of result come back: the connected company,
    ''' the error text when GetLastError reports a nonzero code, or False when an exception is
    ''' thrown. Callers must check which type they received.
    ''' </summary>
    Public Function ConnectCompany(ByVal server As String, ByVal companyDB As String, ByVal userName As String, ByVal password As String, ByVal language As Object, ByVal dbUserName As String, ByVal dbPassword As String, ByVal dbServerType As Object, ByVal licenseServer As String) As Object

        Try

            Dim nError As Long, sError As String = Nothing
            ' The new object replaces whatever mCompany held before, so any earlier connection is
            ' no longer referenced from this field.
            mCompany = CreateObject("SAPbobsCOM.Company")

            mCompany.Server = server
            mCompany.CompanyDB = companyDB
            mCompany.UserName = userName
            mCompany.Password = password
            mCompany.language = language
            mCompany.DbUserName = dbUserName
            mCompany.DbPassword = dbPassword
            mCompany.DbServerType = dbServerType
            mCompany.LicenseServer = licenseServer

            mCompany.Connect()

            mCompany.GetLastError(nError, sError)

            If nError <> 0 Then
                Return sError
            Else
                Return mCompany
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Sub DisconnectCompany(ByVal oCompany As Object)

        oCompany.Disconnect()

        oCompany = Nothing
        GC.Collect()

    End Sub

    ''' <summary>
    ''' Returns an open ADODB connection, or Nothing on any failure. The path is prepended to
    ''' fileName as-is, so it must end with a separator.
    ''' </summary>
    Public Function OpenExcel(ByVal fileName As String, Optional ByVal path As String = "") As Object
        Try
            Dim mCon As Object = CreateObject("ADODB.Connection")
            mCon.CommandTimeout = 1200 ' 20 Minutos
            Dim mConString As String = ""
            ' An explicit path wins; otherwise the company's configured folder is used. If that
            ' setting is empty or Nothing too, the code falls back to C:\, because VB treats
            ' Nothing and an empty string as equal here.
            If path = "" Then path = fCompany.ExcelDocsPath
            If path = Nothing Then path = "C:\"

            ' Files ending in .xlsx, in any case, use the ACE provider; every other extension,
            ' such as .xls, goes to Jet. In both, HDR=YES takes the first row as column names and
            ' IMEX=1 reads mixed-type columns as text.
            If fileName.ToUpper.EndsWith(".XLSX") Then
                mConString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" _
                & path & fileName _
                & ";Extended Properties=""" _
                & "Excel 12.0 Xml;HDR=YES;IMEX=1" _
                & """"
            Else
                mConString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" _
                & path & fileName _
                & ";Extended Properties=""" _
                & "Excel 8.0;HDR=YES;IMEX=1" _
                & """"
            End If


            mCon.ConnectionString = mConString
            mCon.Open()

            Return mCon
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The connection opened here is reachable only through the returned command's
    ''' ActiveConnection. Closing it is therefore up to whoever uses the command.
    ''' </summary>
    Public Function PrepareExcelQuery(ByVal query As String, ByVal fileName As String, Optional ByVal path As String = "") As Object

        Try

            Dim mcon As Object = OpenExcel(fileName, path)
            Dim mCmd As Object = CreateObject("ADODB.Command")
            mCmd.ActiveConnection = mcon
            mCmd.CommandText = query


            Return mCmd

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region

#Region "Utilidades"

    ''' <summary>
    ''' Covers the four Spanish language variants of the UI. Any error while reading the language
    ''' yields False, so English becomes the default.
    ''' </summary>
    Public Function IsSpanish() As Boolean

        Dim Chk As Boolean = False

        Try

            If fPappl.Language = SAPbouiCOM.BoLanguages.ln_Spanish _
            Or fPappl.Language = SAPbouiCOM.BoLanguages.ln_Spanish_Ar _
            Or fPappl.Language = SAPbouiCOM.BoLanguages.ln_Spanish_La _
            Or fPappl.Language = SAPbouiCOM.BoLanguages.ln_Spanish_Pa Then
                Chk = True
            End If

        Catch ex As Exception

        End Try

        Return Chk

    End Function

    ''' <summary>
    ''' The literal "Default" marks that no path was given. For example, fileName "errores" goes to
    ''' &lt;current directory&gt;\Logs\errores.txt, and the folder is created first if missing. Each
    ''' entry is prefixed with the current time in the machine's culture format.
    ''' </summary>
    Public Function WriteLog(ByVal message As String, ByVal fileName As String, Optional ByVal path As String = "Default") As Boolean
        Try
            If path = "Default" Then
                path = System.IO.Directory.GetCurrentDirectory & "\Logs"
            End If

            If Not System.IO.Directory.Exists(path) Then
                System.IO.Directory.CreateDirectory(path)
            End If

            System.IO.File.AppendAllText(path & "\" & fileName & ".txt", DateTime.Now & ", " & message)

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The first button is Yes or Sí. The default of 1 preselects it, and the returned number says
    ''' which button was pressed.
    ''' </summary>
    Public Function AskYesNo(ByVal message As String, Optional ByVal defaultButton As Integer = 1) As Integer

        If IsSpanish() Then
            Return fPappl.MessageBox(message, defaultButton, "Sí", "No")
        Else
            Return fPappl.MessageBox(message, defaultButton, "Yes", "No")
        End If

    End Function

    ''' <summary>
    ''' Stops at the first selected form and fills the ByRef outputs from it. When no form is
    ''' selected, it returns an empty string and leaves both outputs unchanged.
    ''' </summary>
    Public Function GetSelectedFormType(Optional ByRef uniqueID As String = "", Optional ByRef typeCount As Integer = 0) As String

        For i As Integer = 0 To fPappl.Forms.Count - 1

            If fPappl.Forms.Item(i).Selected Then
                uniqueID = fPappl.Forms.Item(i).UniqueID
                typeCount = fPappl.Forms.Item(i).TypeCount
                Return fPappl.Forms.Item(i).TypeEx
            End If

        Next

        Return String.Empty

    End Function

    ''' <summary>
    ''' Writes the default service settings only when no record with key 99 exists. An existing
    ''' record is never overwritten, so repeated calls are harmless.
    ''' </summary>
    Public Sub GuardarConfiguracionServicios()

        Dim mErr As Integer = 0
        Dim mDesc As String = ""
        Dim oUserTable As Object


        Try

            oUserTable = fCompany.UserTables.Item("GS_Configuracion")

            If Not oUserTable.GetByKey(99) Then
                oUserTable.Code = 99
                oUserTable.Name = "(GS)Configuracion Servicios"

                oUserTable.UserFields.Fields.Item("U_ws_FC").Value = "http://edoc.example/eDocColombia/WSEDOC/WSEDOC_FACTURAS.svc?wsdl"
                oUserTable.UserFields.Fields.Item("U_ws_ND").Value = "http://edoc.example/eDocColombia/WSEDOC/WSEDOC_NOTAS_DEBITO.svc?wsdl"
                oUserTable.UserFields.Fields.Item("U_ws_NC").Value = "http://edoc.example/eDocColombia/WSEDOC/WSEDOC_NOTAS_CREDITO.svc?wsdl"
                oUserTable.UserFields.Fields.Item("U_ws_CE").Value = "http://edoc.example/eDocColombia/WSEDOC_FILES/WSEDOC_CONSULTA.svc"
                oUserTable.UserFields.Fields.Item("U_ws_RM").Value = ""
                oUserTable.UserFields.Fields.Item("U_ws_CL").Value = "YOUR_SERVICE_KEY"

                oUserTable.Add()

                fCompany.GetLastError(mErr, mDesc)

                ' Any nonzero error code counts as failure and is shown in the status bar with the
                ' add-on name.
                If mErr Then
                    fPappl.StatusBar.SetText(NombreAddon & " - Error al ingresar configuracion previa: " & mDesc, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                Else
                    fPappl.StatusBar.SetText(NombreAddon & " - Configuracion previa Ingresada", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            oUserTable = Nothing
            GC.Collect()
        End Try

    End Sub

#End Region

    Public Sub r6X8Qb()

        Try

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds an ODBC date literal. For example, 5 March 2024 gives {d'2024-03-05'}, with month and
    ''' day padded to two digits.
    ''' </summary>
    Public Shared Function FechaODBC(ByVal fecha As Date) As String

        Dim a As String = CStr(fecha.Year)
        Dim m As String = CStr(fecha.Month)
        Dim d As String = CStr(fecha.Day)
        ' A two-digit year, from 10 to 99, gets "20" prepended, so year 24 becomes 2024.
        If a.Length = 2 Then
            a = "20" & a
        End If

        Return "{d'" & a & "-" & m.PadLeft(2, "0") & "-" & d.PadLeft(2, "0") & "'}"

    End Function

End Class
