Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

Public Class SearchBoxSetDelKeyTests
    <Fact>
    Public Sub DelShortcutIsClearedWhileTheSearchBoxHasFocusAndAddedBackOnLeave()
        Dim Item As New ButtonItem()
        Dim Button As New ButtonX()
        ' Target is typed Object so late binding reaches Shortcuts on both ButtonItem and ButtonX,
        ' which have no shared type that declares it.
        For Each Target As Object In {Item, Button}
            Target.Shortcuts.Add(eShortcut.Del)
            Using Form As New Form()
                Dim SearchBox As New TextBoxX()
                Dim Other As New TextBox()
                Form.Controls.AddRange({SearchBox, Other})
                SearchBoxSetDelKey.SetEnterAndLeaveEvents(SearchBox, Target)
                ' The form is shown so that setting ActiveControl really moves focus and raises
                ' Enter and Leave.
                Form.Show()

                Form.ActiveControl = SearchBox
                Assert.Equal(0, Target.Shortcuts.Count)

                Form.ActiveControl = Other
                ' Leaving puts Del back exactly once, not twice.
                Assert.Equal(1, Target.Shortcuts.Count)
                Assert.Equal(eShortcut.Del, Target.Shortcuts(0))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub EachSearchBoxQuietsOnlyItsOwnControl()
        Dim FirstButton As New ButtonItem()
        Dim SecondButton As New ButtonItem()
        FirstButton.Shortcuts.Add(eShortcut.Del)
        SecondButton.Shortcuts.Add(eShortcut.Del)
        Using Form As New Form()
            Dim FirstBox As New TextBoxX()
            Dim SecondBox As New TextBoxX()
            Form.Controls.AddRange({FirstBox, SecondBox})
            SearchBoxSetDelKey.SetEnterAndLeaveEvents(FirstBox, FirstButton)
            SearchBoxSetDelKey.SetEnterAndLeaveEvents(SecondBox, SecondButton)
            Form.Show()

            ' Focusing FirstBox clears only FirstButton's shortcut; SecondButton keeps its Del.
            Form.ActiveControl = FirstBox
            Assert.Equal(0, FirstButton.Shortcuts.Count)
            Assert.Equal(1, SecondButton.Shortcuts.Count)
        End Using
    End Sub
End Class
