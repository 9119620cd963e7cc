Namespace Controls.Grids
    ''' <summary>
    ''' One row of a Grid: its data row, or the grid's empty last line before anything is typed
    ''' there (whose values are those shown). Values read as Nothing where the data holds DBNull.
    ''' </summary>
    Public Class GridRow
        Private ReadOnly _grid As Grid
        Private ReadOnly _viewRow As DataGridViewRow

        Friend Sub New(grid As Grid, viewRow As DataGridViewRow)
            _grid = grid
            _viewRow = viewRow
        End Sub

        Public ReadOnly Property DataRow As DataRow
            Get
                Return TryCast(_viewRow.Tag, DataRow)
            End Get
        End Property

        Friend ReadOnly Property ViewRow As DataGridViewRow
            Get
                Return _viewRow
            End Get
        End Property

        Private Shared Function ColumnNameOf(column As Object) As String
            If TypeOf column Is GridColumn Then Return CType(column, GridColumn).ColumnName
            Return CStr(column)
        End Function

        ''' <summary>
        ''' The value of a column, given as a GridColumn or its name.
        ''' </summary>
        Default Public Property Value(column As Object) As Object
            Get
                Dim row As DataRow = DataRow
                Dim name As String = ColumnNameOf(column)
                Dim result As Object
                If row Is Nothing Then
                    If _viewRow.DataGridView Is Nothing OrElse Not _viewRow.DataGridView.Columns.Contains(name) Then Return Nothing
                    result = _viewRow.Cells(name).Value
                ElseIf Not row.Table.Columns.Contains(name) Then
                    Return Nothing
                Else
                    result = If(row.RowState = DataRowState.Detached OrElse row.RowState = DataRowState.Deleted, ReadDetached(row, name), row(name))
                End If
                If result Is DBNull.Value Then Return Nothing
                Return result
            End Get
            Set(value As Object)
                Dim row As DataRow = DataRow
                Dim name As String = ColumnNameOf(column)
                If row Is Nothing Then
                    If _viewRow.DataGridView IsNot Nothing AndAlso _viewRow.DataGridView.Columns.Contains(name) Then _grid.SetNewLineValue(_viewRow.Cells(name), value)
                ElseIf row.Table.Columns.Contains(name) Then
                    row(name) = If(value, DBNull.Value)
                End If
            End Set
        End Property

        Public Property Item(column As Object) As Object
            Get
                Return Value(column)
            End Get
            Set(value As Object)
                Me.Value(column) = value
            End Set
        End Property

        Private Shared Function ReadDetached(row As DataRow, name As String) As Object
            If row.HasVersion(DataRowVersion.Proposed) Then Return row(name, DataRowVersion.Proposed)
            If row.HasVersion(DataRowVersion.Current) Then Return row(name, DataRowVersion.Current)
            If row.HasVersion(DataRowVersion.Original) Then Return row(name, DataRowVersion.Original)
            Return Nothing
        End Function

        ''' <summary>
        ''' The value as the user sees it now: a cell being edited gives the text typed so far. An
        ''' empty text reads as Nothing.
        ''' </summary>
        Public Function ValidationValue(column As Object) As Object
            Dim name As String = ColumnNameOf(column)
            Dim view As DataGridView = _viewRow.DataGridView
            If view IsNot Nothing AndAlso view.IsCurrentCellInEditMode AndAlso view.CurrentCell IsNot Nothing AndAlso
               view.CurrentCell.OwningRow Is _viewRow AndAlso view.CurrentCell.OwningColumn.Name = name Then
                Dim edited As Object = view.CurrentCell.EditedFormattedValue
                If edited Is Nothing OrElse TypeOf edited Is String AndAlso CStr(edited).Trim() = "" Then Return Nothing
                If TypeOf view.CurrentCell Is DataGridViewComboBoxCell Then Return view.CurrentCell.Value
                Return edited
            End If
            Dim result As Object = Value(column)
            If TypeOf result Is String AndAlso CStr(result).Trim() = "" Then Return Nothing
            Return result
        End Function

        ''' <summary>
        ''' The grid's empty last line, or a row added there that the user has not yet left.
        ''' </summary>
        Public ReadOnly Property IsNewRow As Boolean
            Get
                Return DataRow Is Nothing OrElse _grid.IsPendingNewRow(DataRow)
            End Get
        End Property

        ''' <summary>
        ''' A row added in the grid since the data was loaded.
        ''' </summary>
        Public ReadOnly Property IsAdded As Boolean
            Get
                Dim row As DataRow = DataRow
                Return row Is Nothing OrElse row.RowState = DataRowState.Added OrElse row.RowState = DataRowState.Detached
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return _viewRow.Index
            End Get
        End Property
    End Class
End Namespace
