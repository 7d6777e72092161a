' Adds a keyed item to the surface's Items collection, then sizes it and places it either at
' absolute coordinates or beside an existing reference item, which it is then linked to. The
' surface is frozen while these changes are made, and the Finally block unfreezes it whether or
' not a step fails. The method returns the added item, or Nothing if any step throws.
Partial Public Class FuncionesB1
    Public Function AddPlacedItem(ByVal surface As Object, ByVal itemContent As Object, ByVal itemKey As String, ByVal offsetLeft As Integer, ByVal offsetTop As Integer, Optional ByVal referenceKey As String = "", Optional ByVal itemWidth As Integer = -1, Optional ByVal itemHeight As Integer = -1, Optional ByVal sameSizeAsReference As Boolean = False, Optional ByVal isVisible As Boolean = True) As Object

        Try
            surface.Freeze(True)
            surface.Items.Add(itemKey, itemContent)
            surface.Items.Item(itemKey).Visible = isVisible
            ' When copying the reference size, itemWidth and itemHeight are ignored; with an empty
            ' referenceKey the size is left unchanged.
            If sameSizeAsReference = True Then

                If referenceKey <> "" Then
                    surface.Items.Item(itemKey).Width = surface.Items.Item(referenceKey).Width
                    surface.Items.Item(itemKey).Height = surface.Items.Item(referenceKey).Height
                End If

            Else
                ' The default of -1 keeps the item's own size, while 0 is applied as a size.
                If itemWidth >= 0 Then
                    surface.Items.Item(itemKey).Width = itemWidth
                End If
                If itemHeight >= 0 Then
                    surface.Items.Item(itemKey).Height = itemHeight
                End If


            End If


            ' Without a reference item, the offsets are absolute coordinates.
            If referenceKey = "" Then
                surface.Items.Item(itemKey).Top = offsetTop
                surface.Items.Item(itemKey).Left = offsetLeft
            Else
                ' The sign of the offset picks the side: positive places the item below the
                ' reference with that gap, zero aligns the tops, and negative places it above.
                ' With reference Top 100 and Height 20, offset 5 gives 125; with an item Height of
                ' 15, offset -5 gives 80.
                If offsetTop > 0 Then
                    surface.Items.Item(itemKey).Top = surface.Items.Item(referenceKey).Top + surface.Items.Item(referenceKey).Height + offsetTop
                ElseIf offsetTop = 0 Then
                    surface.Items.Item(itemKey).Top = surface.Items.Item(referenceKey).Top
                Else
                    ' This uses the item's own height, so sizing has to happen before positioning.
                    surface.Items.Item(itemKey).Top = surface.Items.Item(referenceKey).Top - surface.Items.Item(itemKey).Height + offsetTop
                End If

                ' The horizontal placement follows the same rule, using widths.
                If offsetLeft > 0 Then
                    surface.Items.Item(itemKey).Left = surface.Items.Item(referenceKey).Left + surface.Items.Item(referenceKey).Width + offsetLeft
                ElseIf offsetLeft = 0 Then
                    surface.Items.Item(itemKey).Left = surface.Items.Item(referenceKey).Left
                Else
                    surface.Items.Item(itemKey).Left = surface.Items.Item(referenceKey).Left - surface.Items.Item(itemKey).Width + offsetLeft
                End If

                surface.Items.Item(itemKey).LinkTo = referenceKey
            End If

            surface.Refresh()
        Catch ex As Exception
            Return Nothing
        Finally
            surface.Freeze(False)
        End Try

        ' This line is reached only when no exception occurred.
        Return surface.Items.Item(itemKey)
    End Function

End Class
