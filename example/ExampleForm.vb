Imports DevComponents
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

''' <summary>
''' One form whose DotNetBar and WinForms controls the library scales on Load. A file path given on
''' the command line is pinned to the taskbar.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' Holds an empty string when no path was given on the command line, and OnLoad then pins
    ''' nothing.
    ''' </summary>
    Private ReadOnly PinPath As String
    Private ReadOnly Bar As New Bar With {.Bounds = New Rectangle(0, 0, 400, 30)}
    ''' <summary>
    ''' This is kept as a field because the constructor ties the search box to this button's Del
    ''' shortcut.
    ''' </summary>
    Private ReadOnly DeleteButton As New ButtonItem With {.Text = "Delete"}
    Private ReadOnly ListView As New ListView With {.View = View.Details, .Bounds = New Rectangle(0, 60, 400, 100)}
    Private ReadOnly Tree As New AdvTree.AdvTree With {.Bounds = New Rectangle(0, 170, 400, 60)}
    ''' <summary>
    ''' This is the tree's only node, held so OnLoad can give it to DPI.SetAdvTreeNodeHeight.
    ''' </summary>
    Private ReadOnly Node As New AdvTree.Node()
    ''' <summary>
    ''' ExpandedBounds starts equal to Bounds; OnLoad scales the former and copies it back.
    ''' </summary>
    Private ReadOnly Panel As New ExpandablePanel With {.Bounds = New Rectangle(0, 240, 200, 60), .BackColor = Color.LightSteelBlue, .ExpandedBounds = New Rectangle(0, 240, 200, 60)}

    Public Shared Sub Main(Args As String())
        Application.Run(New ExampleForm(If(Args.Length > 0, Args(0), "")))
    End Sub

    Public Sub New(PinPath As String)
        Me.PinPath = PinPath
        ClientSize = New Size(420, 320)
        Bar.Items.Add(New ButtonItem With {.Text = "A"})
        Bar.Items.Add(New ButtonItem With {.Text = "Open"})
        DeleteButton.Shortcuts.Add(eShortcut.Del)
        Bar.Items.Add(DeleteButton)

        Dim SearchBox As New TextBoxX With {.Bounds = New Rectangle(0, 32, 200, 24)}
        ' While the search box has focus, Del is taken off DeleteButton's shortcuts, and it is put
        ' back when focus leaves.
        SearchBoxSetDelKey.SetEnterAndLeaveEvents(SearchBox, DeleteButton)

        ListView.Columns.Add("Name", 120)
        ListView.Columns.Add("Size", 60)
        For ColumnNumber As Integer = 1 To 2
            Dim Column As New AdvTree.ColumnHeader()
            Column.Width.Absolute = 100
            Tree.Columns.Add(Column)
        Next
        Tree.Nodes.Add(Node)
        Controls.AddRange({Bar, SearchBox, ListView, Tree, Panel})
    End Sub

    ''' <summary>
    ''' Scaling runs on Load, after the constructor has added every control and item. At an
    ''' AppliedDPI of 144 (scale 1.5), the list columns go from 120 and 60 to 180 and 90, and the
    ''' panel goes from 200 to 300 wide.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        DPI.SetBarButtonMinWidth(Bar)
        DPI.SetListViewColumnWidth(ListView)
        DPI.SetAdvTreeColumnWidth(Tree)
        DPI.SetAdvTreeNodeSpacing(Tree)
        DPI.SetAdvTreeNodeHeight(Node)
        DPI.SetExpandablePanelWidth(Panel)
        ' SetExpandablePanelWidth changes only ExpandedBounds, so this copy is what resizes the
        ' visible panel.
        Panel.Bounds = Panel.ExpandedBounds

        Text = "W11MPCL example - scale " & DPI.GetDPIScale()
        If PinPath <> "" Then
            PinToTask.PinEXEOrEXELNKToTaskbar(PinPath)
            Text &= " - pinned: " & PinToTask.PinnedToTaskbarByPathArg(PinPath)
        End If
    End Sub
End Class
