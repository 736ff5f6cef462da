' Stand-in for the DevExpress utility types: format info, default-boolean, sort order and SVG image data.
Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum FormatType
        None
        Numeric
        DateTime
        Custom
    End Enum

    ''' <summary>The collections the designer fills with AddRange.</summary>
    Public Class RangeCollection(Of T)
        Inherits Collections.ObjectModel.Collection(Of T)

        Public Sub AddRange(entries As T())
            For Each entry In entries
                Add(entry)
            Next
        End Sub
    End Class

    ''' <summary>How a grid column formats its cell values.</summary>
    Public NotInheritable Class FormatInfo
        Public Property FormatString As String = ""
        Public Property FormatType As FormatType = FormatType.None
    End Class

End Namespace

Namespace DevExpress.Utils.Svg

    ''' <summary>Holds SVG data only; nothing renders it.</summary>
    Public NotInheritable Class SvgImage
        Private ReadOnly _data As Byte()

        Public Sub New(stream As IO.Stream)
            Using buffer As New IO.MemoryStream()
                stream.CopyTo(buffer)
                _data = buffer.ToArray()
            End Using
        End Sub
    End Class

End Namespace

Namespace DevExpress.Data

    Public Enum ColumnSortOrder
        None
        Ascending
        Descending
    End Enum

End Namespace
