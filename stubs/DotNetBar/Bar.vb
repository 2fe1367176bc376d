' Stand-in for DevComponents DotNetBar: the Bar and its items, as far as W11MPCL uses them.
Imports System.Collections.ObjectModel

Namespace DevComponents.DotNetBar
    ''' <summary>
    ''' A bar that draws its items' text left to right, each in its own Size.
    ''' </summary>
    Public Class Bar
        Inherits Control

        Public ReadOnly Property Items As SubItemsCollection

        Public Sub New()
            Items = New SubItemsCollection(Me)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim Left As Integer = 0
            For Each Item As BaseItem In Items
                Dim ItemSize As Size = Item.Size
                TextRenderer.DrawText(e.Graphics, Item.Text, Font, New Rectangle(New Point(Left, 0), ItemSize), ForeColor)
                Left += ItemSize.Width
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A Bar's items: adding one makes the Bar its Parent.
    ''' </summary>
    Public Class SubItemsCollection
        Inherits Collection(Of BaseItem)

        Private ReadOnly Owner As Control

        Public Sub New(Owner As Control)
            Me.Owner = Owner
        End Sub

        Protected Overrides Sub InsertItem(Index As Integer, Item As BaseItem)
            Item.Parent = Owner
            MyBase.InsertItem(Index, Item)
        End Sub
    End Class

    Public Class BaseItem
        Public Property Text As String = ""
        Public Property Tag As Object
        Public Property Parent As Control

        ''' <summary>
        ''' The text's measured size in the parent's font, plus a margin.
        ''' </summary>
        Public Overridable ReadOnly Property Size As Size
            Get
                Dim TextSize As Size = TextRenderer.MeasureText(Text, If(Parent?.Font, Control.DefaultFont))
                Return New Size(TextSize.Width + 12, TextSize.Height + 8)
            End Get
        End Property
    End Class

    Public Class ButtonItem
        Inherits BaseItem

        Public Property FixedSize As Size
        Public Property SymbolSet As eSymbolSet
        Public Property Symbol As String = ""
        Public ReadOnly Property Shortcuts As New ArrayList

        ''' <summary>
        ''' FixedSize when one is set, else the measured size.
        ''' </summary>
        Public Overrides ReadOnly Property Size As Size
            Get
                Return If(FixedSize.IsEmpty, MyBase.Size, FixedSize)
            End Get
        End Property
    End Class

    Public Enum eSymbolSet
        Material
    End Enum

    Public Enum eShortcut
        Del
    End Enum
End Namespace
