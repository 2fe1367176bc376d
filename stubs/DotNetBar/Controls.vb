' Stand-in for DevComponents DotNetBar: its controls and styles, as far as W11MPCL uses them.
Namespace DevComponents.DotNetBar
    Public Class ButtonX
        Inherits Button

        Public ReadOnly Property Shortcuts As New ArrayList
    End Class

    Public Class ExpandablePanel
        Inherits Panel

        Public Property ExpandedBounds As Rectangle
    End Class

    Public Class ElementStyle
        Public Property PaddingTop As Integer
        Public Property PaddingBottom As Integer
    End Class
End Namespace

Namespace DevComponents.DotNetBar.Controls
    Public Class TextBoxX
        Inherits TextBox
    End Class
End Namespace
