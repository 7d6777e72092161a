Partial Public Class FuncionesB1

#Region "Shared/Global variables"

#End Region


#Region "Shared/Global methods"

    '********************************************************************************
    'Remove	            (Matrix.DataTable)                              [18/07/2007]
    '********************************************************************************
    '
    '   Notas:
    '       -   Este método elimina de la tabla de datos de una matriz de un
    '           formulario activo las líneas cuya columna contiene el valor buscado.
    '
    '   Parámetros:
    '       -   sItemMatriz (string) .......... ítem de la matriz dentro del formulario
    '       -   iColumna (integer) ............ columna en la que se busca el valor
    '       -   sValor (string) ............... valor que se busca
    '       -   sFormUID (string) ............. "UniqueID" del formulario
    '
    '   Retorno:
    '       -   ningún valor
    '
    '********************************************************************************
    Public Sub EliminarLineasMatriz(ByVal sItemMatriz As String, ByVal iColumna As Integer, ByVal sValor As String, ByVal sFormUID As String)
        'Declaración de variables
        Dim i As Integer
        Dim Fm As Object
        Dim Datos As Object
        Dim Item As Object
        Try

            'Recupero el formulario dentro la colección de formularios activos de la aplicación
            Fm = fPappl.Forms.Item(sFormUID)
            With Fm

                'Recupero el objeto de la matriz
                Datos = .Items.Item(sItemMatriz).Specific
                With Datos

                    'Recupero el número de líneas y recorro desde la última
                    i = .Rows.Count
                    ' Rows are walked from the last one down, so removing a row never shifts the
                    ' index of a row still to be checked. With zero rows the loop does not run.
                    Do Until i < 1
                        'Recupero el valor de la columna
                        Item = .DataTable.GetValue(iColumna, i - 1)
                        'Compruebo si el valor que contiene la columna es el dato con el que se busca
                        If Trim(CStr(Item)) = sValor Then
                            'Si contiene el dato quiere decir que es la línea que se busca, con lo cual elimino la línea
                            Call .DataTable.Rows.Remove(i - 1)
                        End If
                        i = i - 1
                        'Vuelvo hacia atrás
                    Loop

                End With
            End With
        Catch ex As Exception
            ' When mostrarMensajesError is False, any failure is swallowed and rows already
            ' removed stay removed.
            If mostrarMensajesError Then
                fPappl.StatusBar.SetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            End If
        End Try
    End Sub

    '********************************************************************************
    'Close	            (Aplication.Forms)                              [18/07/2007]
    '********************************************************************************
    '
    '   Notas:
    '       -   Este método cierra los formularios activos indicados.
    '
    '   Parámetros:
    '       -   sFormulario (string) .......... tipo del formulario (Standard) o
    '                                           "UniqueID" del formulario (Pairing)
    '       -   eTipo (TipoObjeto) ............ Standard; Usuario = Pairing
    '
    '   Retorno:
    '       -   ningún valor
    '
    '********************************************************************************
    Public Sub CerrarFormularios(ByVal sFormulario As String, ByVal eTipo As TipoObjeto)
        'Declaración de variables
        Dim nFormularios As Integer
        Dim i As Integer
        Dim Fm As Object
        Dim aFms As ArrayList

        ' The count is read once. Neither branch changes the collection before the loop ends.
        nFormularios = fPappl.Forms.Count
        aFms = New ArrayList
        For i = 0 To nFormularios - 1
            If eTipo = TipoObjeto.Standard Then
                If fPappl.Forms.Item(i).TypeEx = sFormulario Then
                    ' guardo la instancia del formulario
                    aFms.Add(fPappl.Forms.Item(i).TypeCount)
                End If
            Else
                'Pairing
                If fPappl.Forms.Item(i).UniqueID = sFormulario Then
                    ' In Pairing mode iInstancia plays no part. A match on UniqueID alone is
                    ' enough.
                    Call fPappl.Forms.Item(i).Close()
                    ' Only the first form with this UniqueID is closed. Leaving the loop right
                    ' after Close also keeps the stale count from 101 from being used.
                    Exit For
                End If
            End If

        Next

        ' This part has no Try, so a failure in GetFormByTypeAndCount or Close reaches the caller
        ' and leaves the remaining forms open.
        If eTipo = TipoObjeto.Standard Then
            For j As Integer = 0 To aFms.Count - 1
                ' Forms are closed only after the scan because closing one while walking Forms by
                ' index would shift the remaining indexes and skip forms. Each form is found again
                ' by its type and the TypeCount stored earlier.
                Fm = fPappl.Forms.GetFormByTypeAndCount(sFormulario, aFms(j))

                ' The form is forced into OK mode before closing, so its current edit mode does
                ' not carry into the Close call.
                If Fm.Mode <> SAPbouiCOM.BoFormMode.fm_OK_MODE Then
                    Fm.Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE
                End If

                Call Fm.Close()
            Next
        End If

    End Sub

    '********************************************************************************
    'EstaAbierto	                                                    [18/09/2006]
    '********************************************************************************
    '
    '   Notas:
    '       -   Esta función detecta si el formulario se encuentra activado.
    '
    '   Parámetros:
    '       -   sFormulario (string) ............. nombre del formulario
    '       -   eTipo (TipoObjeto) ............... Standard; Usuario = Pairing
    '       -   iInstancia (integer, optional) ... instancia, 1 por defecto. Standard
    '
    '   Retorno:
    '       -   True: Está abierto
    '       -   False: No está abierto
    '
    '********************************************************************************
    Public Function EstaAbierto(ByVal sFormulario As String, _
                                           ByVal eTipo As TipoObjeto, _
                                           Optional ByVal iInstancia As Integer = 1) As Boolean
        'Declaración de variables
        Dim nFormularios As Integer
        Dim i As Integer

        nFormularios = fPappl.Forms.Count()

        For i = 0 To nFormularios - 1
            If eTipo = TipoObjeto.Standard Then
                If fPappl.Forms.Item(i).TypeEx = sFormulario Then
                    ' In Standard mode both the type and the instance number must match, so other
                    ' open copies of the same type return False.
                    If fPappl.Forms.Item(i).TypeCount = iInstancia Then
                        Return True
                    End If
                End If
            Else
                If fPappl.Forms.Item(i).UniqueID = sFormulario Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    '********************************************************************************
    'CuantosHayAbiertos	                                             [18/09/2006]
    '********************************************************************************
    '
    '   Notas:
    '       -   Esta función controla si el formulario se encuentra activado. En caso
    '           de estarlo devuelve un valor que representa el número de formularios.
    '
    '   Parámetros:
    '       -   sFormulario (string) ....... nombre del formualrio
    '
    '   Retorno:
    '       -   Número de formularios activos
    '
    '********************************************************************************
    Public Function CuantosHayAbiertos(ByVal sFormulario As String) As Integer
        'Declaración de variables
        Dim i As Integer = 1
        Try

            'Inicilizar la variable de control
            i = 1
            'Recorrer formularios
            Do
                ' GetFormByTypeAndCount throws when no form has this instance number. The catch
                ' ends the probe, and i is then one past the last open instance. For example, with
                ' instances 1 and 2 open, probing 3 throws with i = 3, so 2 is returned.
                Call fPappl.Forms.GetFormByTypeAndCount(sFormulario, i)
                i = i + 1
            Loop While i <= 200
        Catch ex As Exception
        End Try
        ' With no instance open this gives 0. The count stops at the first missing instance
        ' number, and it is capped at 200 (i ends at 201).
        Return i - 1
    End Function

    '********************************************************************************
    'Add	                                                            [12/06/2006]
    '********************************************************************************
    '
    '   Notas:
    '       -   Este método da de alta o actualiza el texto que se muestra para un
    '           ítem (o una columna) de un formulario.
    '
    '   Parámetros:
    '       -   sFormID (string) ................ tipo del formulario
    '       -   sItemID (string) ................ identificador del ítem
    '       -   sTexto (string) ................. texto que se muestra
    '       -   sColumnID (string, optional) .... identificador de la columna, "-1" por defecto
    '       -   bNegrita (boolean, optional) .... texto en negrita o no
    '       -   bCursiva (boolean, optional) .... texto en cursiva o no
    '
    '   Retorno:
    '       -   True | False
    '
    '********************************************************************************
    Public Function GuardarTextoItem(ByVal sFormID As String, _
                           ByVal sItemID As String, _
                           ByVal sTexto As String, _
                  Optional ByVal sColumnID As String = "-1", _
                  Optional ByVal bNegrita As Boolean = False, _
                  Optional ByVal bCursiva As Boolean = False) As Boolean
        'Declaración de variables
        Dim Rc As Integer
        Dim oC As Object

        Rc = 0
        Try

            oC = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oDynamicSystemStrings)
            ' The record is keyed by form type, item and column. The default column "-1" means the
            ' text belongs to the item itself.
            If oC.GetByKey(sFormID, sItemID, sColumnID) = False Then
                With oC
                    .FormID = sFormID
                    .ItemID = sItemID
                    .ColumnID = sColumnID
                    .ItemString = sTexto
                    .IsBold = IIf(Not bNegrita, SAPbobsCOM.BoYesNoEnum.tNO, SAPbobsCOM.BoYesNoEnum.tYES)
                    .IsItalics = IIf(Not bCursiva, SAPbobsCOM.BoYesNoEnum.tNO, SAPbobsCOM.BoYesNoEnum.tYES)
                    ' Add and Update return 0 on success. Any other code makes the function return
                    ' False.
                    Rc = .Add
                    'Controlar que el alta es correcta
                    If Rc <> 0 Then
                        GuardarTextoItem = False
                        Exit Function
                    Else
                        GuardarTextoItem = True
                        Exit Function
                    End If
                End With
            Else
                ' An existing record keeps its keys, and only the text and the bold and italic
                ' flags are rewritten.
                With oC
                    .ItemString = sTexto
                    .IsBold = IIf(Not bNegrita, SAPbobsCOM.BoYesNoEnum.tNO, SAPbobsCOM.BoYesNoEnum.tYES)
                    .IsItalics = IIf(Not bCursiva, SAPbobsCOM.BoYesNoEnum.tNO, SAPbobsCOM.BoYesNoEnum.tYES)
                    Rc = .Update
                    'Controlar que la actualización es correcta
                    If Rc <> 0 Then
                        GuardarTextoItem = False
                        Exit Function
                    Else
                        GuardarTextoItem = True
                    End If
                End With
            End If
        Catch ex As Exception
            ' Any exception, including one thrown while getting the business object, is reported
            ' only as False.
            GuardarTextoItem = False
        Finally
            liberarObjeto(oC)
        End Try
    End Function

    '********************************************************************************
    'Clear	                                                            [12/06/2006]
    '********************************************************************************
    '
    '   Notas:
    '       -   Este método sirve para limpiar el mensaje de la barra de mensajes.
    '
    '   Parámetros:
    '       -   No requiere parámetros de entrada.
    '
    '   Retorno:
    '       -   No tiene retorno
    '
    '********************************************************************************
    Public Sub LimpiarBarraEstado()
        Try

            ' Empty text with smt_None clears the bar. Errors are ignored.
            fPappl.StatusBar.SetText("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

        Catch ex As Exception
        End Try
    End Sub

#End Region


End Class
