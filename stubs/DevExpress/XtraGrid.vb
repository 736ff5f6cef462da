' Stand-in for the DevExpress grid: a details ListView that shows its DataSource through the main GridView's columns.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid

    Public Class GridControl
        Inherits ListView
        Implements ISupportInitialize

        Private _dataSource As Object
        Private _initialised As Boolean

        Public Property MainView As BaseView
        Public ReadOnly Property ViewCollection As New Utils.RangeCollection(Of BaseView)()

        Public Sub New()
            View = System.Windows.Forms.View.Details
            FullRowSelect = True
        End Sub

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                Dim oldList = TryCast(_dataSource, IBindingList)
                If oldList IsNot Nothing Then RemoveHandler oldList.ListChanged, AddressOf OnListChanged
                _dataSource = value
                Dim newList = TryCast(value, IBindingList)
                If newList IsNot Nothing Then AddHandler newList.ListChanged, AddressOf OnListChanged
                If _initialised Then Rebuild()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initialised = True
            Rebuild()
        End Sub

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            If InvokeRequired AndAlso IsHandleCreated Then
                BeginInvoke(New MethodInvoker(AddressOf Rebuild))
            Else
                Rebuild()
            End If
        End Sub

        ''' <summary>Refills the ListView's columns and rows from the DataSource.</summary>
        Private Sub Rebuild()
            Dim view = TryCast(MainView, GridView)
            BeginUpdate()
            Columns.Clear()
            Items.Clear()
            If view IsNot Nothing Then
                Dim shown = view.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
                For Each column In shown
                    ' The header text is the FieldName itself, whereas a DevExpress column shows
                    ' its Caption, by default built from the field name.
                    Columns.Add(column.FieldName, column.Width)
                Next
                Dim rows As New List(Of Object)
                Dim source = TryCast(_dataSource, IEnumerable)
                If source IsNot Nothing Then
                    For Each row In source
                        rows.Add(row)
                    Next
                End If
                ' Only the first SortInfo entry orders the rows, whereas the DevExpress grid sorts
                ' by every sorted column in turn.
                If view.SortInfo.Count > 0 AndAlso view.SortInfo(0).SortOrder <> Data.ColumnSortOrder.None Then
                    Dim sort = view.SortInfo(0)
                    Dim sign = If(sort.SortOrder = Data.ColumnSortOrder.Descending, -1, 1)
                    ' OrderBy is stable, so equal keys keep their list order.
                    rows = rows.OrderBy(Function(r) ReadValue(r, sort.Column.FieldName),
                                        Comparer(Of Object).Create(Function(a, b) sign * Comparer.Default.Compare(a, b))).ToList()
                End If
                For Each row In rows
                    Dim cells = shown.Select(Function(c) FormatCell(ReadValue(row, c.FieldName), c.DisplayFormat)).ToArray()
                    If cells.Length > 0 Then Items.Add(New ListViewItem(cells))
                Next
            End If
            EndUpdate()
        End Sub

        Private Shared Function ReadValue(row As Object, field As String) As Object
            If row Is Nothing Then Return Nothing
            Dim prop = TypeDescriptor.GetProperties(row).Find(field, False)
            Dim value = If(prop Is Nothing, Nothing, prop.GetValue(row))
            Return If(TypeOf value Is DBNull, Nothing, value)
        End Function

        Private Shared Function FormatCell(value As Object, format As Utils.FormatInfo) As String
            If value Is Nothing Then Return ""
            If format.FormatType <> Utils.FormatType.None AndAlso Not String.IsNullOrEmpty(format.FormatString) Then
                Return String.Format("{0:" & format.FormatString & "}", value)
            End If
            Return value.ToString()
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public MustInherit Class BaseView
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Class GridView
        Inherits BaseView
        Implements ISupportInitialize

        Public Property Name As String
        Public Property GridControl As GridControl
        Public ReadOnly Property Columns As New Utils.RangeCollection(Of GridColumn)()
        Public ReadOnly Property SortInfo As New Utils.RangeCollection(Of GridColumnSortInfo)()
        Public ReadOnly Property OptionsView As New GridOptionsView()

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public NotInheritable Class GridOptionsView
        ''' <summary>
        ''' Only held: a ListView has no group panel, unlike the DevExpress grid view, which shows
        ''' one above the columns while this is True.
        ''' </summary>
        Public Property ShowGroupPanel As Boolean = True
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    Public Class GridColumn
        Public Property Name As String
        Public Property FieldName As String = ""
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer = 75
        Public ReadOnly Property DisplayFormat As New Utils.FormatInfo()
    End Class

    Public NotInheritable Class GridColumnSortInfo
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property SortOrder As Data.ColumnSortOrder

        Public Sub New(column As GridColumn, order As Data.ColumnSortOrder)
            Me.Column = column
            SortOrder = order
        End Sub
    End Class

End Namespace
