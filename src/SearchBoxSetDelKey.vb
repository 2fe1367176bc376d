' Lets a DotNetBar search box keep the Delete key while it has focus: registering maps the box to
' a button, entering the box clears that button's shortcuts, and leaving it adds Del back.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

Public Class SearchBoxSetDelKey
    ''' <summary>
    ''' The control that each hooked search box quiets, found by the box that raises the event.
    ''' </summary>
    Private Shared delShortcutItems As New Dictionary(Of Object, Object)
    Public Shared Sub SetEnterAndLeaveEvents(ByVal FindTextBox As TextBoxX, ByVal HaveDelShortcutControl As Object)
        ' Assigning by key replaces any earlier mapping for the same box, but calling this twice
        ' attaches each handler twice.
        delShortcutItems(FindTextBox) = HaveDelShortcutControl
        AddHandler FindTextBox.Enter, AddressOf SearchBoxEnterEventHandle
        AddHandler FindTextBox.Leave, AddressOf SearchBoxLeaveEventHandle
    End Sub

    Private Shared Sub SearchBoxEnterEventHandle(sender As Object, e As EventArgs)
        Dim delShortcutItem = delShortcutItems(sender)
        ' Only one cast fits the stored object; the other throws and is swallowed, so either
        ' button type works.
        Try : CType(delShortcutItem, ButtonItem).Shortcuts.Clear() : Catch ex As Exception : End Try
        Try : CType(delShortcutItem, ButtonX).Shortcuts.Clear() : Catch ex As Exception : End Try
    End Sub


    Private Shared Sub SearchBoxLeaveEventHandle(sender As Object, e As EventArgs)
        Dim delShortcutItem = delShortcutItems(sender)
        ' Whichever cast succeeds gets Del added back.
        Try : CType(delShortcutItem, ButtonItem).Shortcuts.Add(eShortcut.Del) : Catch ex As Exception : End Try
        Try : CType(delShortcutItem, ButtonX).Shortcuts.Add(eShortcut.Del) : Catch ex As Exception : End Try
    End Sub


End Class
