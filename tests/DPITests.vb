Imports DevComponents
Imports DevComponents.DotNetBar

' Tests that set the registry scale or settings must not run in parallel with each other.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance for each test and disposes it afterwards, so each test starts
''' without WindowMetrics unless it writes the key itself.
''' </summary>
Public Class DPITests
    Implements IDisposable

    Private Const WindowMetrics As String = "Control Panel\Desktop\WindowMetrics"

    ''' <summary>
    ''' Writes the value that DPI.AppliedDPI reads, which fixes the scale for the test: 144 gives
    ''' 1.5 and 120 gives 1.25.
    ''' </summary>
    Private Shared Sub SetAppliedDPI(Value As Integer)
        Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(WindowMetrics)
            Key.SetValue("AppliedDPI", Value, RegistryValueKind.DWord)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The False argument keeps this from throwing when a test never created the key.
        Registry.CurrentUser.DeleteSubKeyTree(WindowMetrics, False)
    End Sub

    <Fact>
    Public Sub ScaleIsAppliedDPIOver96AndOneWhenTheValueIsMissing()
        ' The key is deleted first so that the missing-value case is what gets checked: 96 and
        ' scale 1.0.
        Registry.CurrentUser.DeleteSubKeyTree(WindowMetrics, False)
        Assert.Equal(96, DPI.AppliedDPI)
        Assert.Equal(1.0F, DPI.GetDPIScale())

        SetAppliedDPI(144)
        Assert.Equal(144, DPI.AppliedDPI)
        Assert.Equal(1.5F, DPI.GetDPIScale())
    End Sub

    <Fact>
    Public Sub SettingTheDPIWritesLogPixelsAndWin8DpiScalingAndDropsWindowMetrics()
        ' Two passes: a DPI of 120 with Win8DpiScaling 1, and the default 96 with 0.
        For Each Setting In {New With {.Dpi = 120, .Scaling = 1}, New With {.Dpi = 96, .Scaling = 0}}
            ' WindowMetrics is recreated on each pass, so the Null check below proves the setter
            ' itself removed it.
            SetAppliedDPI(144)
            DPI.AppliedDPI = Setting.Dpi

            Assert.Null(Registry.CurrentUser.OpenSubKey(WindowMetrics))
            Using Desktop As RegistryKey = Registry.CurrentUser.OpenSubKey("Control Panel\Desktop")
                Assert.Equal(Setting.Dpi, Desktop.GetValue("LogPixels"))
                Assert.Equal(RegistryValueKind.DWord, Desktop.GetValueKind("LogPixels"))
                Assert.Equal(Setting.Scaling, Desktop.GetValue("Win8DpiScaling"))
                Assert.Equal(RegistryValueKind.DWord, Desktop.GetValueKind("Win8DpiScaling"))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub NarrowBarButtonsGetTheMinimumWidthAndWideOnesAreLeftAlone()
        SetAppliedDPI(144)
        Dim Bar As New Bar()
        Dim Narrow As New ButtonItem With {.Text = "A"}
        Dim Wide As New ButtonItem With {.Text = "A caption far wider than the minimum"}
        Bar.Items.Add(Narrow)
        Bar.Items.Add(Wide)
        ' The height is read before the call because, once FixedSize is set, Size returns
        ' FixedSize instead of measuring.
        Dim NarrowHeight As Integer = Narrow.Size.Height

        DPI.SetBarButtonMinWidth(Bar)

        ' The width comes out as 56 and the height as the measured one over 1.5; a measured 21,
        ' for instance, would give 14.
        Assert.Equal(New Size(56, CInt(NarrowHeight / 1.5)), Narrow.FixedSize)
        Assert.True(Wide.FixedSize.IsEmpty)
    End Sub

    <Fact>
    Public Sub ResettingABarButtonSetsTextTagAndSymbolAndKeepsTheMinimumWidth()
        SetAppliedDPI(144)
        Dim Bar As New Bar()
        Dim Button As New ButtonItem With {.Text = "Old caption"}
        Bar.Items.Add(Button)

        ' Arguments by position: the button, minimum width 56, new text, tag, symbol set and hex
        ' symbol; "e5cd" becomes the character U+E5CD.
        DPI.ResetBarButtonItemTextSymbolSize(Button, 56, "Go", "go", eSymbolSet.Material, "e5cd")

        Assert.Equal("Go", Button.Text)
        Assert.Equal("go", Button.Tag)
        Assert.Equal(ChrW(&HE5CD).ToString(), Button.Symbol)
        Assert.Equal(56, Button.FixedSize.Width)
    End Sub

    ''' <summary>
    ''' No AppliedDPI is written here, so Dispose has left it missing and the scale is 1.
    ''' </summary>
    <Fact>
    Public Sub NewTextClearsAnEarlierFixedSizeAndNullTextIsKept()
        Dim Bar As New Bar()
        Dim Button As New ButtonItem With {.Text = "A", .FixedSize = New Size(56, 20)}
        Bar.Items.Add(Button)

        DPI.ResetBarButtonItemTextSymbolSize(Button, NewText:="A caption far wider than the minimum")
        Assert.True(Button.FixedSize.IsEmpty)

        ' NewText is left out here, so the text is kept and only the tag changes.
        DPI.ResetBarButtonItemTextSymbolSize(Button, Tag:="kept text")
        Assert.Equal("A caption far wider than the minimum", Button.Text)
        Assert.Equal("kept text", Button.Tag)
    End Sub

    <Fact>
    Public Sub SettingAButtonsTextAndSymbolDoesNotSizeIt()
        SetAppliedDPI(144)
        Dim Button As New ButtonItem With {.Text = "Old"}

        DPI.SetButtonItemTextSymbol(Button, "A", "a", eSymbolSet.Material, "41")

        Assert.Equal("A", Button.Text)
        Assert.Equal("a", Button.Tag)
        Assert.Equal("A", Button.Symbol)
        Assert.True(Button.FixedSize.IsEmpty)
        ' "zz" is not hex, and ThrowsAny accepts any exception type.
        Assert.ThrowsAny(Of Exception)(Sub() DPI.SetButtonItemTextSymbol(Button, HexSymbol:="zz"))
    End Sub

    <Fact>
    Public Sub ListViewColumnsAreScaled()
        SetAppliedDPI(144)
        Dim List As New ListView()
        List.Columns.Add("Name", 100)
        List.Columns.Add("Size", 50)

        DPI.SetListViewColumnWidth(List)

        ' 100 × 1.5 = 150 and 50 × 1.5 = 75.
        Assert.Equal(150, List.Columns(0).Width)
        Assert.Equal(75, List.Columns(1).Width)
    End Sub

    <Fact>
    Public Sub VisibleAdvTreeColumnsAreScaledAndHiddenOnesKept()
        SetAppliedDPI(144)
        Dim Tree As New AdvTree.AdvTree()
        Dim Shown As New AdvTree.ColumnHeader()
        Dim Hidden As New AdvTree.ColumnHeader With {.Visible = False}
        Shown.Width.Absolute = 100
        Hidden.Width.Absolute = 100
        Tree.Columns.AddRange({Shown, Hidden})

        DPI.SetAdvTreeColumnWidth(Tree)

        Assert.Equal(150, Shown.Width.Absolute)
        Assert.Equal(100, Hidden.Width.Absolute)
    End Sub

    <Fact>
    Public Sub StoredNodeSpacingIsScaledAndRounded()
        ' 3 × 120/96 = 3.75, which rounds to 4; the stored spacing itself stays 3.
        SetAppliedDPI(120)
        DPI.AdvTreeNodeSpacing = 3
        Dim Tree As New AdvTree.AdvTree()

        DPI.SetAdvTreeNodeSpacing(Tree)

        Assert.Equal(3, DPI.AdvTreeNodeSpacing)
        Assert.Equal(4, Tree.NodeSpacing)
    End Sub

    <Fact>
    Public Sub StoredNodeHeightBecomesScaledPadding()
        SetAppliedDPI(144)
        DPI.AdvTreeNodeHeight = 19
        Dim Node As New AdvTree.Node()

        DPI.SetAdvTreeNodeHeight(Node)

        Assert.Equal(19, DPI.AdvTreeNodeHeight)
        ' At scale 1.5 with a stored height of 19, the padding totals 6, split evenly.
        Assert.Equal(3, Node.Style.PaddingTop)
        Assert.Equal(3, Node.Style.PaddingBottom)
    End Sub

    <Fact>
    Public Sub OddPaddingGivesTheExtraPixelToTheBottomAndLowHeightsGetNone()
        SetAppliedDPI(120)
        Dim Odd As New AdvTree.Node()
        ' This overload takes the height directly instead of the stored AdvTreeNodeHeight. At
        ' scale 1.25 it gives a padding total of 5, with the odd pixel at the bottom.
        DPI.SetAdvTreeNodeHeight(Odd, 19)
        Assert.Equal(2, Odd.Style.PaddingTop)
        Assert.Equal(3, Odd.Style.PaddingBottom)

        Dim Low As New AdvTree.Node()
        DPI.SetAdvTreeNodeHeight(Low, 15)
        Assert.Equal(0, Low.Style.PaddingTop)
        Assert.Equal(0, Low.Style.PaddingBottom)
    End Sub

    <Fact>
    Public Sub ExpandablePanelWidthIsScaledAndZeroLeftAlone()
        SetAppliedDPI(144)
        Dim Panel As New ExpandablePanel With {.ExpandedBounds = New Rectangle(1, 2, 200, 80)}
        Dim Empty As New ExpandablePanel With {.ExpandedBounds = New Rectangle(1, 2, 0, 80)}

        DPI.SetExpandablePanelWidth(Panel)
        DPI.SetExpandablePanelWidth(Empty)

        ' Only the width changes, from 200 × 1.5 to 300; X, Y and height are kept.
        Assert.Equal(New Rectangle(1, 2, 300, 80), Panel.ExpandedBounds)
        Assert.Equal(New Rectangle(1, 2, 0, 80), Empty.ExpandedBounds)
    End Sub
End Class
