' Adds an item of the given type to a SAP Business One form, sets its position, size, pane and
' caption (or combo description display), and returns True on success or False on an unsupported
' caption or any exception.
Partial Public Class FuncionesB1

    Function AddFormItem(ByVal form As Object, ByVal itemType As Object, ByVal itemUid As String, ByVal caption As String, ByVal itemLeft As Integer, ByVal itemTop As Integer, ByVal itemWidth As Integer, ByVal itemHeight As Integer, Optional ByVal pane As Integer = 0, Optional ByVal displayDesc As Boolean = False) As Boolean
        Try
            With form.Items.Add(itemUid, itemType)
                ' Comparing an Integer with Nothing compares it with zero, so a zero argument
                ' leaves that property at its default; for example itemTop = 0 skips setting Top.
                If itemLeft <> Nothing Then .Left = itemLeft
                If itemWidth <> Nothing Then .Width = itemWidth
                If itemTop <> Nothing Then .Top = itemTop
                If itemHeight <> Nothing Then .Height = itemHeight
                ' The colon keeps both assignments under this single-line If, so FromPane and
                ' ToPane are set together only for a nonzero pane.
                If pane <> Nothing Then .FromPane = pane : .ToPane = pane
                ' An empty caption also equals Nothing here, so it skips caption handling.
                If caption <> Nothing Then
                    If itemType = SAPbouiCOM.BoFormItemTypes.it_STATIC Then
                        .Specific.Caption = caption
                    ElseIf itemType = SAPbouiCOM.BoFormItemTypes.it_BUTTON Then
                        .Specific.Caption = caption
                    ElseIf itemType = SAPbouiCOM.BoFormItemTypes.it_EDIT Or itemType = SAPbouiCOM.BoFormItemTypes.it_EXTEDIT Or itemType = SAPbouiCOM.BoFormItemTypes.it_FOLDER Then
                        .Specific.Caption = caption
                    Else
                        ' The item has already been added to the form when this returns False.
                        AddFormItem = False : Exit Function
                    End If
                ElseIf itemType = SAPbouiCOM.BoFormItemTypes.it_COMBO_BOX Then
                    ' Only combo boxes given no caption reach this branch.
                    If displayDesc = True Then form.Items.Item(itemUid).DisplayDesc = True
                End If
            End With
            AddFormItem = True
        Catch ex As Exception
            ' Any exception from the COM calls is swallowed and reported only as False.
            AddFormItem = False
        End Try
    End Function
End Class
