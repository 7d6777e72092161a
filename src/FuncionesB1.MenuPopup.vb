' Adds a popup entry to the SAP Business One menu tree through fPappl, with the depth chosen by
' which of the optional menu IDs are filled in. Any existing entry with the same UID is removed
' first, then the new one is added at the requested position or at the end. Errors are logged, not
' rethrown.
Imports System.Security.Cryptography
Imports System.Data.SqlClient

Partial Public Class FuncionesB1

    ''' <summary>
    ''' The deepest non-empty ID wins. For example, parentMenu "A", subMenu "B" and subSubMenu ""
    ''' adds the popup under B inside A.
    ''' </summary>
    Public Sub AddMenuPopup(ByVal menuCaption As String, ByVal menuUid As String, Optional ByVal parentMenu As String = "", Optional ByVal subMenu As String = "", Optional ByVal subSubMenu As String = "", Optional ByVal imageFile As String = "", Optional ByVal position As Integer = -1)
        Try
            ' A name such as "a.png" becomes StartupPath\carpetaImagenes\a.png, but only the
            ' top-level branch assigns it to the entry.
            If imageFile <> "" Then
                imageFile = Application.StartupPath & "\" & carpetaImagenes & "\" & imageFile
            End If
            If subSubMenu <> "" Then
                ' Removing before adding makes repeated calls replace the entry rather than
                ' duplicate it.
                If fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Item(subSubMenu).SubMenus.Exists(menuUid) Then
                    fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Item(subSubMenu).SubMenus.Remove(fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Item(subSubMenu).SubMenus.Item(menuUid))
                End If
                ' A position of -1 means append. Count is read after the removal, so three
                ' children that include menuUid leave two, and the popup goes at index 2.
                If position = -1 Then
                    position = fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Item(subSubMenu).SubMenus.Count()
                End If
                fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Item(subSubMenu).SubMenus.Add(menuUid, menuCaption, SAPbouiCOM.BoMenuType.mt_POPUP, position)
            ElseIf subMenu <> "" Then
                If fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Exists(menuUid) Then
                    fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Remove(fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Item(menuUid))
                End If
                If position = -1 Then
                    position = fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Count()
                End If
                fPappl.Menus.Item(parentMenu).SubMenus.Item(subMenu).SubMenus.Add(menuUid, menuCaption, SAPbouiCOM.BoMenuType.mt_POPUP, position)
            ElseIf parentMenu <> "" Then
                If fPappl.Menus.Item(parentMenu).SubMenus.Exists(menuUid) Then
                    fPappl.Menus.Item(parentMenu).SubMenus.Remove(fPappl.Menus.Item(parentMenu).SubMenus.Item(menuUid))
                End If
                If position = -1 Then
                    position = fPappl.Menus.Item(parentMenu).SubMenus.Count()
                End If
                fPappl.Menus.Item(parentMenu).SubMenus.Add(menuUid, menuCaption, SAPbouiCOM.BoMenuType.mt_POPUP, position)
            Else
                ' With no parent given, the popup goes under the fixed menu ID 43520.
                If fPappl.Menus.Item("43520").SubMenus.Exists(menuUid) Then
                    fPappl.Menus.Item("43520").SubMenus.Remove(fPappl.Menus.Item("43520").SubMenus.Item(menuUid))
                End If
                If position = -1 Then
                    position = fPappl.Menus.Item("43520").SubMenus.Count()
                End If
                fPappl.Menus.Item("43520").SubMenus.Add(menuUid, menuCaption, SAPbouiCOM.BoMenuType.mt_POPUP, position)
                fPappl.Menus.Item("43520").SubMenus.Item(menuUid).Image = imageFile
            End If
        Catch ex As Exception
            ' If Add fails after the remove step, the old entry is already gone. The caller only
            ' sees this log line.
            Utilitario.Util_Log.Escribir_Log("AddMenuPopup , Menu: " & menuUid & " - Error: " & ex.Message, "FuncionesB1")
        End Try
    End Sub

End Class
