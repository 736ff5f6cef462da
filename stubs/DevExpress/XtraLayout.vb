' Stand-in for the DevExpress layout control: a Panel that keeps its controls where the designer put them.
Imports System.ComponentModel

Namespace DevExpress.XtraLayout

    Public Enum SizeConstraintsType
        [Default]
        SupportHorzAlignment
        Custom
    End Enum

    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize

        ''' <summary>
        ''' Only held: item Location and Size never move any control, whereas the DevExpress layout
        ''' control places its controls from these items.
        ''' </summary>
        Public Property Root As LayoutControlGroup

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class BaseLayoutItem
        Implements ISupportInitialize

        Public Property Name As String
        Public Property Location As Point
        Public Property Size As Size
        Public Property TextSize As Size
        Public Property TextVisible As Boolean = True

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public Property EnableIndentsWithoutBorders As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
        Public Property GroupBordersVisible As Boolean = True
        Public ReadOnly Property Items As New Utils.RangeCollection(Of BaseLayoutItem)()
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Public Property Control As Control
        Public Property MaxSize As Size
        Public Property MinSize As Size
        Public Property SizeConstraintsType As SizeConstraintsType
    End Class

End Namespace
