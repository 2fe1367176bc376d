Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

Public Class SearchBoxSetDelKey
    ''' <summary>
    ''' Shared, so all hooked search boxes use one control, and each call replaces it.
    ''' </summary>
    Private Shared delShortcutItem
    Public Shared Sub SetEnterAndLeaveEvents(ByVal FindTextBox As TextBoxX, ByVal HaveDelShortcutControl As Object)
        delShortcutItem = HaveDelShortcutControl
        AddHandler FindTextBox.Enter, AddressOf SearchBoxEnterEventHandle
        AddHandler FindTextBox.Leave, AddressOf SearchBoxLeaveEventHandle
    End Sub

    Private Shared Sub SearchBoxEnterEventHandle(sender As Object, e As EventArgs)
        ' Only one cast fits, so the control may be a ButtonItem or ButtonX; the other throws and
        ' is ignored.
        Try : CType(delShortcutItem, ButtonItem).Shortcuts.Clear() : Catch ex As Exception : End Try
        Try : CType(delShortcutItem, ButtonX).Shortcuts.Clear() : Catch ex As Exception : End Try
    End Sub


    Private Shared Sub SearchBoxLeaveEventHandle(sender As Object, e As EventArgs)
        ' Restores only Del, not every shortcut cleared on Enter.
        Try : CType(delShortcutItem, ButtonItem).Shortcuts.Add(eShortcut.Del) : Catch ex As Exception : End Try
        Try : Dim LoopVariableD = CType(delShortcutItem, ButtonX).Shortcuts.Add(eShortcut.Del) : Catch ex As Exception : End Try
    End Sub


End Class
