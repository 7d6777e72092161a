' Registers a string item in the client's menu tree under a parent reached through the shared
' fPappl application object, up to four levels below mainMenu. The deepest non-empty submenu
' argument picks the parent, and the branches are tried in the order subMenu3, subMenu2, subMenu1,
' then mainMenu itself. Each branch runs the same three steps: drop any child with the same id,
' resolve the position, then add.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Permissions


Partial Public Class FuncionesB1
    ''' <summary>
    ''' If Item throws, for example on a missing parent id, the Catch logs the error and no entry is
    ''' added. A position of -1 means append.
    ''' </summary>
    Public Sub AddMenuEntry(ByVal menuUid As String, ByVal caption As String, ByVal mainMenu As String, Optional ByVal subMenu1 As String = "", Optional ByVal subMenu2 As String = "", Optional ByVal subMenu3 As String = "", Optional ByVal position As Integer = -1)
        Try
            ' For example, subMenu2 = "B" with subMenu3 empty skips this branch and uses the path
            ' mainMenu, subMenu1, B.
            If subMenu3 <> "" Then
                ' Removing an existing child first means repeated calls leave one entry, carrying
                ' the latest caption.
                If fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Item(subMenu3).SubMenus.Exists(menuUid) Then
                    fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Item(subMenu3).SubMenus.Remove(fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Item(subMenu3).SubMenus.Item(menuUid))
                End If
                If position = -1 Then
                    ' Count is read after the removal, so a parent left with 3 children yields
                    ' position 3, the slot after the last one.
                    position = fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Item(subMenu3).SubMenus.Count
                End If
                ' The type is always mt_STRING, so this method never creates a popup.
                fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Item(subMenu3).SubMenus.Add(menuUid, caption, SAPbouiCOM.BoMenuType.mt_STRING, position)
            ElseIf subMenu2 <> "" Then
                ' Same remove, count, add sequence as above, one level shallower.
                If fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Exists(menuUid) Then
                    fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Remove(fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Item(menuUid))
                End If
                If position = -1 Then
                    position = fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Count
                End If
                fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(subMenu2).SubMenus.Add(menuUid, caption, SAPbouiCOM.BoMenuType.mt_STRING, position)
            ElseIf subMenu1 <> "" Then
                ' Same sequence, directly under subMenu1.
                If fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Exists(menuUid) Then
                    fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Remove(fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Item(menuUid))
                End If
                If position = -1 Then
                    position = fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Count
                End If
                fPappl.Menus.Item(mainMenu).SubMenus.Item(subMenu1).SubMenus.Add(menuUid, caption, SAPbouiCOM.BoMenuType.mt_STRING, position)
            Else
                ' Same sequence, directly under mainMenu.
                If fPappl.Menus.Item(mainMenu).SubMenus.Exists(menuUid) Then
                    fPappl.Menus.Item(mainMenu).SubMenus.Remove(fPappl.Menus.Item(mainMenu).SubMenus.Item(menuUid))
                End If
                If position = -1 Then
                    position = fPappl.Menus.Item(mainMenu).SubMenus.Count
                End If
                fPappl.Menus.Item(mainMenu).SubMenus.Add(menuUid, caption, SAPbouiCOM.BoMenuType.mt_STRING, position)
            End If
        Catch ex As Exception
            ' The message carries menuUid so the failing entry can be identified. The exception is
            ' not rethrown, so the caller gets no signal.
            Utilitario.Util_Log.Escribir_Log("AddMenuEntry , Menu: " & menuUid & " - Error: " & ex.Message, "FuncionesB1")
        End Try

    End Sub

End Class
