' Small stand-in for the Infragistics.Win.UltraWinGrid library (which can't be had here); not the
' real one. The grid shows its data through a WinForms DataGrid docked inside it.

Namespace Infragistics.Win.UltraWinGrid

    Public Enum AllowAddNew
        [Default]
        Yes
        No
    End Enum

    Public Enum CellClickAction
        [Default]
        Edit
        RowSelect
        CellSelect
    End Enum

    Public Enum HeaderClickAction
        [Default]
        [Select]
        SortSingle
        SortMulti
    End Enum

    Public Enum SelectType
        [Default]
        None
        [Single]
        Extended
    End Enum

    Public Enum ScrollBounds
        [Default]
        Scroll
        ScrollToFill
    End Enum

    Public Enum ScrollStyle
        [Default]
        Deferred
        Immediate
    End Enum

    Public Class GroupByBox
        Public Property Appearance As New Appearance
        Public Property BandLabelAppearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property PromptAppearance As New Appearance
    End Class

    ''' <summary>
    ''' Of all these settings only AllowDelete is read by this grid. Appearances, click actions,
    ''' borders and the add and update permissions are stored but change nothing on screen, unlike
    ''' Infragistics, where they govern how the grid looks and behaves.
    ''' </summary>
    Public Class UltraGridOverride
        Public Property ActiveCellAppearance As New Appearance
        Public Property ActiveRowAppearance As New Appearance
        Public Property AllowAddNew As AllowAddNew
        Public Property AllowDelete As DefaultableBoolean
        Public Property AllowUpdate As DefaultableBoolean
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property CardAreaAppearance As New Appearance
        Public Property CellAppearance As New Appearance
        Public Property CellClickAction As CellClickAction
        Public Property CellPadding As Integer = -1
        Public Property GroupByRowAppearance As New Appearance
        Public Property HeaderAppearance As New Appearance
        Public Property HeaderClickAction As HeaderClickAction
        Public Property HeaderStyle As HeaderStyle
        Public Property RowAppearance As New Appearance
        Public Property RowSelectors As DefaultableBoolean
        Public Property SelectTypeRow As SelectType
        Public Property TemplateAddRowAppearance As New Appearance
    End Class

    Public Class UltraGridLayout
        Private ReadOnly _grid As UltraGrid

        Friend Sub New(grid As UltraGrid)
            _grid = grid
        End Sub

        Public Property Appearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property CaptionVisible As DefaultableBoolean
        Public ReadOnly Property GroupByBox As New GroupByBox
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public ReadOnly Property Override As New UltraGridOverride
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property Bands As New ObjectModel.ReadOnlyCollection(Of UltraGridBand)(New UltraGridBand() {})

        Public ReadOnly Property ActiveRow As UltraGridRow
            Get
                Return _grid.FindActiveRow()
            End Get
        End Property
    End Class

    Public Class UltraGridBand
        Friend ReadOnly Table As DataTable
        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Columns As New ColumnsCollection

        Friend Sub New(index As Integer, table As DataTable)
            Me.Index = index
            Me.Table = table
            For Each dc As DataColumn In table.Columns
                Columns.Add(New UltraGridColumn(dc.ColumnName))
            Next
        End Sub
    End Class

    Public Class ColumnsCollection
        Inherits ObjectModel.KeyedCollection(Of String, UltraGridColumn)

        Friend Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(item As UltraGridColumn) As String
            Return item.Key
        End Function
    End Class

    Public Class UltraGridColumn
        Public ReadOnly Property Key As String
        Public Property Hidden As Boolean
        Public ReadOnly Property Header As ColumnHeader
        Public Property CellAppearance As New Appearance
        Public Property Format As String

        Friend Sub New(key As String)
            Me.Key = key
            Header = New ColumnHeader(key)
        End Sub
    End Class

    Public Class ColumnHeader
        Private ReadOnly _key As String
        Private _caption As String

        Friend Sub New(key As String)
            _key = key
        End Sub

        ' Unset, the caption is the column's key.
        Public Property Caption As String
            Get
                Return If(_caption, _key)
            End Get
            Set(value As String)
                _caption = value
            End Set
        End Property
    End Class

    Public Class UltraGridRow
        Friend ReadOnly DataRow As DataRow
        Public ReadOnly Property Band As UltraGridBand
        Public ReadOnly Property Cells As New CellsCollection
        Public Property Appearance As New Appearance

        Friend Sub New(band As UltraGridBand, row As DataRow)
            Me.Band = band
            DataRow = row
            For Each col In band.Columns
                Cells.Add(New UltraGridCell(Me, col))
            Next
        End Sub
    End Class

    Public Class CellsCollection
        Inherits ObjectModel.KeyedCollection(Of String, UltraGridCell)

        Friend Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(item As UltraGridCell) As String
            Return item.Column.Key
        End Function
    End Class

    Public Class UltraGridCell
        Private ReadOnly _row As UltraGridRow
        Public ReadOnly Property Column As UltraGridColumn

        Friend Sub New(row As UltraGridRow, column As UltraGridColumn)
            _row = row
            Me.Column = column
        End Sub

        ''' <summary>
        ''' The value can only be read here, while Infragistics's UltraGridCell.Value can also be
        ''' set to change the underlying data.
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                Return _row.DataRow(Column.Key)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This carries no data here, unlike Infragistics, whose version gives the grid's layout
    ''' through e.Layout.
    ''' </summary>
    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
    End Class

    Public Class InitializeRowEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As UltraGridRow

        Friend Sub New(row As UltraGridRow)
            Me.Row = row
        End Sub
    End Class

    Public Class BeforeRowsDeletedEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property Rows As UltraGridRow()
        ''' <summary>
        ''' Nothing here reads DisplayPromptMsg, so rows are deleted without the confirmation
        ''' message that Infragistics shows when it is True.
        ''' </summary>
        Public Property DisplayPromptMsg As Boolean = True

        Friend Sub New(rows As UltraGridRow())
            Me.Rows = rows
        End Sub
    End Class

    Public Class UltraGrid
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _inner As InnerGrid
        Private _dataSource, _boundTo As Object
        Private _bound, _restyling As Boolean
        Private _styledTop As CurrencyManager
        Private _childStyle As DataGridTableStyle
        Friend ReadOnly Rows As New List(Of UltraGridRow)

        Public Event InitializeLayout As EventHandler(Of InitializeLayoutEventArgs)
        Public Event InitializeRow As EventHandler(Of InitializeRowEventArgs)
        Public Event BeforeRowsDeleted As EventHandler(Of BeforeRowsDeletedEventArgs)
        Public Event AfterRowsDeleted As EventHandler

        Public ReadOnly Property DisplayLayout As UltraGridLayout

        Public Sub New()
            DisplayLayout = New UltraGridLayout(Me)
            ' The inner grid and every table style are read-only, so cells are never edited and
            ' rows never added, whatever AllowUpdate, AllowAddNew or CellClickAction say, unlike
            ' Infragistics.
            _inner = New InnerGrid(Me) With {.Dock = DockStyle.Fill, .ReadOnly = True, .CaptionVisible = False}
            Controls.Add(_inner)
            AddHandler _inner.DataSourceChanged, Sub() Restyle()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ' Setting it binds at once.
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                DataBind()
            End Set
        End Property

        ' Band 0 is the first table, band 1 the child table of the first relation. Binding again to
        ' the source already bound does nothing.
        Public Sub DataBind()
            ' A source that is not a DataSet, such as a DataTable or a list, gives no bands and an
            ' empty grid here, though Infragistics binds those too. Relations after the first, or
            ' nested more than one level deep, also get no band.
            If _bound AndAlso _boundTo Is _dataSource Then Return
            _bound = True
            _boundTo = _dataSource
            Dim ds = TryCast(_dataSource, DataSet)
            Dim bands As New List(Of UltraGridBand)
            Rows.Clear()
            _inner.ResetView()
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                bands.Add(New UltraGridBand(0, ds.Tables(0)))
                If ds.Relations.Count > 0 Then bands.Add(New UltraGridBand(1, ds.Relations(0).ChildTable))
            End If
            DisplayLayout.Bands = bands.AsReadOnly()
            _restyling = True
            Try
                _inner.SetDataBinding(If(bands.Count = 0, Nothing, ds), If(bands.Count = 0, "", ds.Tables(0).TableName))
            Finally
                _restyling = False
            End Try
            If bands.Count = 0 Then Return
            RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs())
            Restyle(True)
            For Each drv As DataRowView In ds.Tables(0).DefaultView
                Dim row As New UltraGridRow(bands(0), drv.Row)
                Rows.Add(row)
                RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(row))
            Next
        End Sub

        Private Sub Restyle(Optional force As Boolean = False)
            If _restyling Then Return
            _restyling = True
            Try
                If force Then
                    _styledTop = Nothing
                    _childStyle = Nothing
                    For Each tb In _inner.Controls.OfType(Of DataGridTextBox)().ToList()
                        _inner.Controls.Remove(tb)
                    Next
                End If
                RestyleNow()
            Finally
                _restyling = False
            End Try
        End Sub

        ' Gives the inner grid a table style for the band it shows: captions, formats and alignment,
        ' hidden columns left out. Mono's DataGrid only finds the relations (the expander) for a style
        ' added empty, so the style is added empty, then trimmed. No style is left in TableStyles:
        ' Mono's DataGrid fails (NullReferenceException) when it swaps a named style in while
        ' navigating to child rows, so the child style is set again after each navigation
        ' (DataSourceChanged), and the top style kept as long as the top rows' CurrencyManager stays.
        Private Sub RestyleNow()
            Dim cm = _inner.Manager
            Dim view = If(cm Is Nothing, Nothing, TryCast(cm.List, DataView))
            If view Is Nothing Then Return
            Dim band As UltraGridBand = Nothing
            For Each b In DisplayLayout.Bands
                If b.Table Is view.Table Then band = b
            Next
            If band Is Nothing OrElse (band.Index = 0 AndAlso cm Is _styledTop) Then Return
            Dim name = CType(view, ITypedList).GetListName(Nothing)
            _inner.TableStyles.Clear()
            If band.Index > 0 AndAlso _childStyle IsNot Nothing Then
                _inner.TableStyles.Add(_childStyle)
                _inner.TableStyles.Clear()
                Return
            End If
            Dim ts As New DataGridTableStyle With {.MappingName = name, .ReadOnly = True}
            _inner.TableStyles.Add(ts)
            For Each cs In New List(Of DataGridColumnStyle)(ts.GridColumnStyles.Cast(Of DataGridColumnStyle)())
                Dim col = If(band.Columns.Contains(cs.MappingName), band.Columns(cs.MappingName), Nothing)
                If col Is Nothing OrElse col.Hidden Then
                    ts.GridColumnStyles.Remove(cs)
                    Continue For
                End If
                cs.HeaderText = col.Header.Caption
                cs.ReadOnly = True
                Dim tb = TryCast(cs, DataGridTextBoxColumn)
                If tb IsNot Nothing Then tb.Format = col.Format
                If col.CellAppearance.TextHAlign = HAlign.Center Then cs.Alignment = Windows.Forms.HorizontalAlignment.Center
                If col.CellAppearance.TextHAlign = HAlign.Right Then cs.Alignment = Windows.Forms.HorizontalAlignment.Right
                cs.NullText = ""
                Dim w = TextRenderer.MeasureText(cs.HeaderText, _inner.Font).Width
                For i = 0 To Math.Min(view.Count, 200) - 1
                    Dim v = view(i)(col.Key)
                    Dim f = TryCast(v, IFormattable)
                    Dim text = If(f IsNot Nothing AndAlso Not String.IsNullOrEmpty(col.Format), f.ToString(col.Format, Nothing), Convert.ToString(v))
                    w = Math.Max(w, TextRenderer.MeasureText(text, _inner.Font).Width)
                Next
                cs.Width = Math.Max(ts.PreferredColumnWidth, w + 16)
            Next
            _inner.TableStyles.Clear()
            If band.Index = 0 Then _styledTop = cm Else _childStyle = ts
        End Sub

        ' The inner grid's current row: a band 0 row, or a child row once the user has gone into them.
        Friend Function FindActiveRow() As UltraGridRow
            Dim cm = _inner.Manager
            If cm Is Nothing OrElse cm.Position < 0 OrElse cm.Position >= cm.Count Then Return Nothing
            Dim drv = TryCast(cm.Current, DataRowView)
            If drv Is Nothing Then Return Nothing
            For Each r In Rows
                If r.DataRow Is drv.Row Then Return r
            Next
            For Each band In DisplayLayout.Bands
                If band.Table Is drv.Row.Table Then Return New UltraGridRow(band, drv.Row)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Only the active row is deleted here, not the selected rows as in Infragistics. Every
        ''' collected row that ends up Deleted then has AcceptChanges called, so it leaves its table
        ''' with no pending deletion for a data adapter. Infragistics leaves such rows in the
        ''' Deleted state.
        ''' </summary>
        Private Sub DeleteActiveRow()
            If DisplayLayout.Override.AllowDelete = DefaultableBoolean.False Then Return
            Dim row = FindActiveRow()
            If row Is Nothing Then Return
            Dim e As New BeforeRowsDeletedEventArgs(New UltraGridRow() {row})
            RaiseEvent BeforeRowsDeleted(Me, e)
            If e.Cancel Then Return
            Dim affected As New List(Of DataRow)
            Collect(row.DataRow, affected)
            row.DataRow.Delete()
            For Each r In affected
                If r.RowState = DataRowState.Deleted Then r.AcceptChanges()
            Next
            Rows.Remove(row)
            RaiseEvent AfterRowsDeleted(Me, EventArgs.Empty)
        End Sub

        Private Shared Sub Collect(row As DataRow, list As List(Of DataRow))
            If list.Contains(row) Then Return
            list.Add(row)
            For Each rel As DataRelation In row.Table.ChildRelations
                For Each child In row.GetChildRows(rel)
                    Collect(child, list)
                Next
            Next
        End Sub

        Private Class InnerGrid
            Inherits DataGrid
            Private ReadOnly _owner As UltraGrid

            Public Sub New(owner As UltraGrid)
                _owner = owner
            End Sub

            Friend ReadOnly Property Manager As CurrencyManager
                Get
                    Return ListManager
                End Get
            End Property

            ' Back to the top rows, all collapsed (Mono keeps both across a new binding).
            Friend Sub ResetView()
                Try
                    NavigateBack()
                    Dim cm = ListManager
                    For i = 0 To If(cm Is Nothing, 0, cm.Count) - 1
                        If IsExpanded(i) Then Collapse(i)
                    Next
                Catch ex As Exception
                End Try
            End Sub

            ' Delete goes to the owner's row deletion; the DataGrid never deletes rows itself.
            Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
                If keyData = Keys.Delete Then
                    _owner.DeleteActiveRow()
                    Return True
                End If
                Return MyBase.ProcessCmdKey(msg, keyData)
            End Function
        End Class
    End Class

End Namespace
