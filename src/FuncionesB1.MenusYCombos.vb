Partial Public Class FuncionesB1

    ''' <summary>
    ''' Any exception is swallowed, so callers get no sign of failure.
    ''' </summary>
    Public Sub RemoveMenu(ByVal menuUid As String)
        Try
            fPappl.Menus.Remove(fPappl.Menus.Item(menuUid))
        Catch ex As Exception

        End Try
    End Sub

    Public Sub OpenUserTable(ByVal tableName As String)
        Try
            ' The first menu in this ID range whose caption starts with tableName is opened. It is
            ' a prefix match, so a shorter name can open a longer table's menu.
            For menuIndex As Integer = 51201 To 51999
                If fPappl.Menus.Item(menuIndex.ToString).String.ToString.StartsWith(tableName) Then
                    fPappl.Menus.Item(menuIndex.ToString).Activate()
                    Exit Sub
                End If
            Next
            fPappl.MessageBox("No se pudo encontrar la tabla de usuario " & tableName)
        Catch ex As Exception

        End Try
    End Sub

    Friend Shared Function GetTypeAt(ByVal types As Type(), ByVal index As Integer) As Type
        Dim result As Type = Nothing
        Return result
    End Function

    Public Sub FillFormCombo(ByVal formUid As String, ByVal itemUid As String, ByVal query As String, Optional ByVal addBlank As Boolean = False)
        Try
            Dim oCombo As Object
            Dim oForm As Object

            oForm = fPappl.Forms.Item(formUid)
            oCombo = oForm.Items.Item(itemUid).Specific
            FillCombo(oCombo, query, addBlank)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills the combo in one grid cell, chosen by column and row.
    ''' </summary>
    Public Sub FillGridCombo(ByVal formUid As String, ByVal gridUid As String, ByVal columnUid As String, ByVal row As Integer, ByVal query As String, Optional ByVal addBlank As Boolean = False)
        Try
            Dim oCell As Object
            Dim oForm As Object
            Dim oGrid As Object
            Dim oColumn As Object

            oForm = fPappl.Forms.Item(formUid)
            oGrid = oForm.Items.Item(gridUid).Specific
            oColumn = oGrid.Columns.Item(columnUid)
            oCell = oColumn.Cells.Item(row).Specific

            FillCombo(oCell, query, addBlank)

        Catch ex As Exception

        End Try
    End Sub

    Public Sub FillCombo(ByVal combo As Object, ByVal query As String, Optional ByVal addBlank As Boolean = False)
        Try
            Dim firstValue As String = Nothing
            Dim oRecordset As Object
            Dim index As Integer

            If combo.ValidValues.Count > 0 Then

                For index = 0 To combo.ValidValues.Count - 1
                    ' Index 0 is removed every pass because the list shrinks after each removal;
                    ' the loop bound is fixed at the starting count, so every entry goes.
                    combo.ValidValues.Remove(0, SAPbouiCOM.BoSearchKey.psk_Index)
                Next

            End If

            oRecordset = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            oRecordset.DoQuery(query)

            ' The blank is added after clearing and before the query rows, so it is always the
            ' first choice.
            If addBlank Then
                combo.ValidValues.Add("", "")
            End If

            If oRecordset.RecordCount > 0 Then
                oRecordset.MoveFirst()
                firstValue = oRecordset.Fields.Item(0).Value
                Do While Not oRecordset.EoF
                    ' With one column the value is also its description; otherwise only the first
                    ' two columns are used.
                    If oRecordset.Fields.Count = 1 Then
                        combo.ValidValues.Add(oRecordset.Fields.Item(0).Value, oRecordset.Fields.Item(0).Value)
                    Else
                        combo.ValidValues.Add(oRecordset.Fields.Item(0).Value, oRecordset.Fields.Item(1).Value)
                    End If
                    oRecordset.MoveNext()
                Loop
            Else
                firstValue = "Definir nuevo"
            End If
            liberarObjeto(oRecordset)
        Catch ex As Exception

        End Try
    End Sub
End Class
