' Scales WinForms and DotNetBar controls by the ratio of the current user's applied DPI to 96, and
' reads or writes that DPI and two tree layout settings in the registry. GetDPIScale supplies the
' scale factor, and every sizing helper calls it and multiplies design-time sizes by it. The
' column and panel helpers multiply the control's current width, so repeated calls compound.
' Button helpers compare measured widths against a scaled minimum but assign FixedSize in unscaled
' units. Tree node height above a 15-pixel base is turned into top and bottom padding.
Imports Microsoft.Win32

Public Class DPI
    ''' <summary>
    ''' Per-user settings key under HKCU, built from the assembly's company name, so the path
    ''' follows that attribute; the node spacing and height properties read and write here.
    ''' </summary>
    Private Shared RegistryLocation As String = "SOFTWARE\" & My.Application.Info.CompanyName & "\WinMPTools"
    ''' <summary>
    ''' Writing deletes the WindowMetrics key, with False so a missing key does not throw, then
    ''' stores the requested DPI as LogPixels. Reading returns WindowMetrics\AppliedDPI with 96 as
    ''' the fallback argument, so right after a write the read falls back to 96 until AppliedDPI is
    ''' written there again.
    ''' </summary>
    Shared Property AppliedDPI As Integer
        Set(DPIValue As Integer)
            'https://learn.microsoft.com/en-us/dotnet/desktop/winforms/automatic-scaling-in-windows-forms

            Registry.CurrentUser.DeleteSubKeyTree("Control Panel\Desktop\WindowMetrics", False)

            REG_DWORD_SetValue(Registry.CurrentUser, "Control Panel\Desktop", "LogPixels", DPIValue, TriState.UseDefault)

            ' 96 is the 100% baseline: Win8DpiScaling is 0 only for 96 and 1 for every other
            ' value, such as 120 or 144.
            If DPIValue = 96 Then
                REG_DWORD_SetValue(Registry.CurrentUser, "Control Panel\Desktop", "Win8DpiScaling", 0, TriState.UseDefault)
            Else
                REG_DWORD_SetValue(Registry.CurrentUser, "Control Panel\Desktop", "Win8DpiScaling", 1, TriState.UseDefault)
            End If

        End Set
        Get
            Return REG_DWORD_GetValue(Registry.CurrentUser, "Control Panel\Desktop\WindowMetrics", "AppliedDPI", 96)
        End Get
    End Property

    ''' <summary>
    ''' VB's / operator divides in floating point, so 144 gives 1.5 and 120 gives 1.25. Any
    ''' exception while reading the registry yields 1.0, which leaves callers' sizes unchanged
    ''' instead of failing.
    ''' </summary>
    Public Shared Function GetDPIScale() As Single
        Dim DPIScale As Single
        Try
            DPIScale = AppliedDPI / 96
        Catch ex As Exception
            DPIScale = 1.0F
        End Try

        Return DPIScale
    End Function

    ''' <summary>
    ''' Only ButtonItem entries are checked; other item types are skipped. The first exception is
    ''' swallowed and leaves the remaining items unprocessed.
    ''' </summary>
    Public Shared Sub SetBarButtonMinWidth(BarName As DevComponents.DotNetBar.Bar, Optional BarButtonMinWidth As Integer = 56)
        Try
            Dim DPIScale As Single = GetDPIScale()
            ' The minimum is compared in scaled pixels: at scale 1.5 the default 56 becomes 84, so
            ' a 70-pixel-wide button gets a fixed size.
            Dim BarButtonMinWidth_DPIScale As Integer = Math.Round(BarButtonMinWidth * DPIScale)

            For Each btn As DevComponents.DotNetBar.BaseItem In BarName.Items
                If TypeOf btn Is DevComponents.DotNetBar.ButtonItem Then
                    Dim btnItem As DevComponents.DotNetBar.ButtonItem = btn
                    If btn.Size.Width < BarButtonMinWidth_DPIScale Then
                        ' Both dimensions are passed in 96-DPI terms: width is the unscaled
                        ' minimum (56) and height is divided by the scale, e.g. 36 / 1.5 = 24.
                        btnItem.FixedSize = New Size(BarButtonMinWidth, btnItem.Size.Height / DPIScale)
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The string "null" for NewText or Tag, and an empty HexSymbol, each mean leave that property
    ''' unchanged. After those updates the scaled minimum width is reapplied.
    ''' </summary>
    Public Shared Sub ResetBarButtonItemTextSymbolSize(ButtonItemName As DevComponents.DotNetBar.ButtonItem, Optional BarButtonMinWidth As Integer = 56, Optional NewText As String = "null", Optional Tag As String = "null", Optional SymbolSet As DevComponents.DotNetBar.eSymbolSet = DevComponents.DotNetBar.eSymbolSet.Material, Optional HexSymbol As String = "")
        If NewText <> "null" Then
            ' An earlier FixedSize would hold the old width, so it is cleared before the new text
            ' is set and the button can measure to the new text.
            If ButtonItemName.FixedSize.Width > 0 Then
                ButtonItemName.FixedSize = New Size(0, 0)
            End If

            ButtonItemName.Text = NewText
        End If
        ' Refresh plus DoEvents lets the parent lay out again, so Size reflects the new text
        ' before the width check below.
        ButtonItemName.Parent.Refresh()
        System.Windows.Forms.Application.DoEvents()

        If Tag <> "null" Then
            ButtonItemName.Tag = Tag
        End If

        If HexSymbol <> "" Then
            ButtonItemName.SymbolSet = SymbolSet
            ' The "&H" prefix makes CInt parse HexSymbol as hexadecimal, e.g. "41" becomes 65 and
            ' ChrW gives "A"; a non-hex string throws, and nothing here catches it.
            ButtonItemName.Symbol = ChrW(CInt("&H" + HexSymbol))
        End If

        Dim DPIScale As Single = GetDPIScale()
        Dim BarButtonMinWidth_DPIScale As Integer = Math.Round(BarButtonMinWidth * DPIScale)
        ' Same rule as SetBarButtonMinWidth: compare against the scaled minimum, then fix the size
        ' in unscaled units.
        If ButtonItemName.Size.Width < BarButtonMinWidth_DPIScale Then
            ButtonItemName.FixedSize = New Size(BarButtonMinWidth, ButtonItemName.Size.Height / DPIScale)
        End If

        ' A second refresh lets the parent redraw with the final FixedSize.
        ButtonItemName.Parent.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Same sentinels and updates as ResetBarButtonItemTextSymbolSize, but FixedSize is neither
    ''' cleared nor reapplied and nothing is refreshed.
    ''' </summary>
    Public Shared Sub SetButtonItemTextSymbol(ButtonItemName As DevComponents.DotNetBar.ButtonItem, Optional NewText As String = "null", Optional Tag As String = "null", Optional SymbolSet As DevComponents.DotNetBar.eSymbolSet = DevComponents.DotNetBar.eSymbolSet.Material, Optional HexSymbol As String = "")
        If NewText <> "null" Then
            ButtonItemName.Text = NewText
        End If

        If Tag <> "null" Then
            ButtonItemName.Tag = Tag
        End If

        If HexSymbol <> "" Then
            ButtonItemName.SymbolSet = SymbolSet
            ButtonItemName.Symbol = ChrW(CInt("&H" + HexSymbol))
        End If
    End Sub

    Public Shared Sub SetListViewColumnWidth(ListViewName As ListView)
        Try
            For Each col As ColumnHeader In ListViewName.Columns
                ' At scale 1.25 a 100-pixel column becomes 125, the Single product being converted
                ' back to Integer on assignment; each call multiplies again, and exceptions are
                ' swallowed.
                col.Width = col.Width * GetDPIScale()
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub SetAdvTreeColumnWidth(AdvTreeName As DevComponents.AdvTree.AdvTree)
        Try
            For Each col As DevComponents.AdvTree.ColumnHeader In AdvTreeName.Columns
                ' Hidden columns keep their width; only the Absolute part of each visible column's
                ' width is scaled.
                If col.Visible = True Then
                    col.Width.Absolute = col.Width.Absolute * GetDPIScale()
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Property AdvTreeNodeSpacing() As Int16
        Get
            ' Stored as a DWORD under RegistryLocation and read with 0 as the fallback argument.
            Return REG_DWORD_GetValue(Registry.CurrentUser, RegistryLocation, "AdvTreeNodeSpacing", 0)
        End Get
        Set(Value As Int16)
            REG_DWORD_SetValue(Registry.CurrentUser, RegistryLocation, "AdvTreeNodeSpacing", Value, TriState.UseDefault)
        End Set
    End Property

    Public Shared Sub SetAdvTreeNodeSpacing(AdvTreeName As DevComponents.AdvTree.AdvTree)
        ' Starts from the stored value, not the tree's current spacing, so repeated calls give the
        ' same result; 4 at scale 1.5 gives 6.
        AdvTreeName.NodeSpacing = Math.Round(AdvTreeNodeSpacing * GetDPIScale())
    End Sub

    Public Shared Property AdvTreeNodeHeight() As Int16
        Get
            Return REG_DWORD_GetValue(Registry.CurrentUser, RegistryLocation, "AdvTreeNodeHeight", 19)
        End Get
        Set(Value As Int16)
            REG_DWORD_SetValue(Registry.CurrentUser, RegistryLocation, "AdvTreeNodeHeight", Value, TriState.UseDefault)
        End Set
    End Property

    ''' <summary>
    ''' Minimal 19, Default 19
    ''' </summary>
    Public Shared Sub SetAdvTreeNodeHeight(ByVal node As DevComponents.AdvTree.Node)
        ' A node without a Style gets a new ElementStyle so padding can be set on it.
        If node.Style Is Nothing Then
            node.Style = New DevComponents.DotNetBar.ElementStyle()
        End If

        ' Only height above the 15-pixel base becomes padding; 15 or less leaves existing padding
        ' untouched. Example: 19 at scale 1.5 gives 4 * 1.5 = 6, padded 3 and 3; at 1.25 it gives
        ' 5, padded 2 top and 3 bottom.
        Dim BaseNodeHeight As Int16 = 15
        Dim NodeHeightDiff As Int16
        If AdvTreeNodeHeight > BaseNodeHeight Then
            NodeHeightDiff = AdvTreeNodeHeight - BaseNodeHeight

            ' Assigning the Single product to Int16 rounds it, e.g. 5 * 1.25 = 6.25 becomes 6.
            Dim ComputedNodeHeight As Int16 = NodeHeightDiff * DPI.GetDPIScale

            If MathClass.IsEven(ComputedNodeHeight) Then
                node.Style.PaddingTop = ComputedNodeHeight / 2
                node.Style.PaddingBottom = node.Style.PaddingTop
            Else
                ' For odd values Int drops the half on top and the extra pixel goes to the bottom.
                node.Style.PaddingTop = Int(ComputedNodeHeight / 2)
                node.Style.PaddingBottom = node.Style.PaddingTop + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Minimal 19
    ''' </summary>
    Public Shared Sub SetAdvTreeNodeHeight(ByVal node As DevComponents.AdvTree.Node, ByVal nodeHeight As Int16)
        If node.Style Is Nothing Then
            node.Style = New DevComponents.DotNetBar.ElementStyle()
        End If

        ' Same padding calculation as the overload above, but from the nodeHeight argument instead
        ' of the stored AdvTreeNodeHeight.
        Dim BaseNodeHeight As Int16 = 15
        Dim NodeHeightDiff As Int16
        If nodeHeight > BaseNodeHeight Then
            NodeHeightDiff = nodeHeight - BaseNodeHeight

            Dim ComputedNodeHeight As Int16 = NodeHeightDiff * DPI.GetDPIScale

            If MathClass.IsEven(ComputedNodeHeight) Then
                node.Style.PaddingTop = ComputedNodeHeight / 2
                node.Style.PaddingBottom = node.Style.PaddingTop
            Else
                node.Style.PaddingTop = Int(ComputedNodeHeight / 2)
                node.Style.PaddingBottom = node.Style.PaddingTop + 1
            End If
        End If

    End Sub

    Public Shared Sub SetExpandablePanelWidth(ExpandablePanelName As DevComponents.DotNetBar.ExpandablePanel)
        Try
            Dim expandedBoundsWidth As Integer = ExpandablePanelName.ExpandedBounds.Width
            ' A zero or negative expanded width is left alone; otherwise only the width is
            ' multiplied, keeping X, Y and Height, and each call multiplies again.
            If expandedBoundsWidth > 0 Then
                expandedBoundsWidth = expandedBoundsWidth * GetDPIScale()
                ExpandablePanelName.ExpandedBounds = New Rectangle(ExpandablePanelName.ExpandedBounds.X,
                         ExpandablePanelName.ExpandedBounds.Y,
                         expandedBoundsWidth,
                         ExpandablePanelName.ExpandedBounds.Height)
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
