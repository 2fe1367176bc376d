' Stand-in for DevComponents DotNetBar: the AdvTree control, as far as W11MPCL uses it.
Namespace DevComponents.AdvTree
    ''' <summary>
    ''' Unlike DotNetBar's AdvTree, this stub paints no columns or nodes.
    ''' </summary>
    Public Class AdvTree
        Inherits Control

        Public ReadOnly Property Columns As New List(Of ColumnHeader)
        Public ReadOnly Property Nodes As New List(Of Node)
        Public Property NodeSpacing As Integer
    End Class

    Public Class ColumnHeader
        Public Property Visible As Boolean = True
        Public ReadOnly Property Width As New ColumnWidth
    End Class

    Public Class ColumnWidth
        Public Property Absolute As Integer
    End Class

    Public Class Node
        Public Property Style As DevComponents.DotNetBar.ElementStyle
    End Class
End Namespace
