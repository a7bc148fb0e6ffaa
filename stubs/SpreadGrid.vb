' A plain stand-in for the FarPoint Spread grid ActiveX control, built on DataGridView.
' Only what fCommonMappings calls. Columns and rows are 1-based; row 0 holds the column headers.
' Col/Row = -1 means every column/row (Row starts at -1, so column formats set before any
' Row is chosen apply to the whole column, rows added later included).
' A user's combo pick (or any change of a combo cell's value made through the inner
' DataGridView, Controls(0)) raises ComboSelChange once the cell holds the picked text.

Imports System.Linq

Namespace FPUSpreadADO

    ''' <summary>
    ''' Imitates the Spread grid on a DataGridView. Col, Row, Col2, Row2 and BlockMode pick the
    ''' cells, or the whole columns, that the next format property changes. SetText, GetText and
    ''' SetArray move text in and out, with row 0 as the column headers. ComboSelChange is raised
    ''' for combo picks and user edits of combo cells, but not for values written through SetText or
    ''' the format setters.
    ''' </summary>
    Public Enum BackColorStyleConstants
        BackColorStyleOverVertGridOnly = 2
    End Enum

    Public Enum UnitTypeConstants
        UnitTypeTwips = 2
    End Enum

    Public Enum TypeHAlignConstants
        TypeHAlignCenter = 2
    End Enum

    Public Enum CellTypeConstants
        CellTypeComboBox = 8
    End Enum

    Public Enum UserColActionConstants
        UserColActionSort = 1
    End Enum

    Public Enum SortByConstants
        SortByRow = 0
    End Enum

End Namespace

Namespace AxFPUSpreadADO

    Public Class _DSpreadEvents_ComboSelChangeEvent
        Public col As Integer
        Public row As Integer

        Public Sub New(ByVal col As Integer, ByVal row As Integer)
            Me.col = col
            Me.row = row
        End Sub
    End Class

    Public Class AxfpSpread
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Public Event ComboSelChange(ByVal sender As Object, ByVal e As _DSpreadEvents_ComboSelChangeEvent)

        Private WithEvents dgv As New SpreadGridView
        Private blnInternal As Boolean
        Private intCol As Integer = -1
        Private intRow As Integer = -1
        Private intCol2 As Integer = -1
        Private intRow2 As Integer = -1
        Private blnSortAscending As Boolean = True

        Public Property BlockMode As Boolean
        ''' <summary>
        ''' Only stored: no data is bound from it here, whereas the real control fills its cells
        ''' from the bound data source.
        ''' </summary>
        Public Property DataSource As Object
        Public Property OcxState As AxHost.State
        Public Property UnitType As FPUSpreadADO.UnitTypeConstants
        Public Property UserColAction As FPUSpreadADO.UserColActionConstants

        Public Sub New()
            dgv.Dock = DockStyle.Fill
            dgv.AllowUserToAddRows = False
            dgv.AllowUserToDeleteRows = False
            dgv.AllowUserToOrderColumns = False
            dgv.RowHeadersVisible = False
            dgv.SelectionMode = DataGridViewSelectionMode.CellSelect
            dgv.MultiSelect = False
            dgv.BackgroundColor = SystemColors.Window
            Controls.Add(dgv)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public WriteOnly Property Col As Integer
            Set(ByVal value As Integer)
                intCol = value
            End Set
        End Property

        Public WriteOnly Property Row As Integer
            Set(ByVal value As Integer)
                intRow = value
            End Set
        End Property

        Public WriteOnly Property Col2 As Integer
            Set(ByVal value As Integer)
                intCol2 = value
            End Set
        End Property

        Public WriteOnly Property Row2 As Integer
            Set(ByVal value As Integer)
                intRow2 = value
            End Set
        End Property

        Public Property MaxCols As Integer
            Get
                Return dgv.ColumnCount
            End Get
            Set(ByVal value As Integer)
                While dgv.ColumnCount < value
                    Dim dgvCol As New DataGridViewColumn(New DataGridViewTextBoxCell)
                    dgvCol.SortMode = DataGridViewColumnSortMode.NotSortable
                    dgv.Columns.Add(dgvCol)
                End While
                While dgv.ColumnCount > value
                    dgv.Columns.RemoveAt(dgv.ColumnCount - 1)
                End While
            End Set
        End Property

        Public Property MaxRows As Integer
            Get
                Return dgv.RowCount
            End Get
            Set(ByVal value As Integer)
                If value > 0 AndAlso dgv.ColumnCount = 0 Then MaxCols = 1
                dgv.RowCount = value
            End Set
        End Property

        ''' <summary>The last row that holds any text (0 when none does).</summary>
        Public ReadOnly Property DataRowCnt As Integer
            Get
                For r As Integer = dgv.RowCount - 1 To 0 Step -1
                    For Each cell As DataGridViewCell In dgv.Rows(r).Cells
                        If CStr(cell.Value) <> "" Then Return r + 1
                    Next
                Next
                Return 0
            End Get
        End Property

        Public WriteOnly Property FontName As String
            Set(ByVal value As String)
                dgv.Font = New Font(value, dgv.Font.Size)
            End Set
        End Property

        ''' <summary>Over the vertical grid lines only: the horizontal lines stay visible.</summary>
        Public WriteOnly Property BackColorStyle As FPUSpreadADO.BackColorStyleConstants
            Set(ByVal value As FPUSpreadADO.BackColorStyleConstants)
                ' The value is ignored and the borders are always horizontal-only, whereas the
                ' real control gives each BackColorStyle constant its own look.
                dgv.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
            End Set
        End Property

        ''' <summary>The cells that Col/Row (or, with BlockMode, Col..Col2 x Row..Row2) name.</summary>
        Private Function TargetCells() As List(Of DataGridViewCell)
            Dim lst As New List(Of DataGridViewCell)
            Dim c1 As Integer = intCol, c2 As Integer = intCol, r1 As Integer = intRow, r2 As Integer = intRow
            If BlockMode Then
                c2 = intCol2
                r2 = intRow2
            End If
            If c1 = -1 Or c2 = -1 Then c1 = 1 : c2 = dgv.ColumnCount
            If r1 = -1 Or r2 = -1 Then r1 = 1 : r2 = dgv.RowCount
            For r As Integer = Math.Max(r1, 1) To Math.Min(r2, dgv.RowCount)
                For c As Integer = Math.Max(c1, 1) To Math.Min(c2, dgv.ColumnCount)
                    lst.Add(dgv(c - 1, r - 1))
                Next
            Next
            Return lst
        End Function

        ''' <summary>The columns named when Row is -1 (whole columns), for formats that new rows inherit.</summary>
        Private Function TargetColumns() As List(Of DataGridViewColumn)
            Dim lst As New List(Of DataGridViewColumn)
            If intRow <> -1 Then Return lst
            Dim c1 As Integer = intCol, c2 As Integer = If(BlockMode, intCol2, intCol)
            If c1 = -1 Or c2 = -1 Then c1 = 1 : c2 = dgv.ColumnCount
            For c As Integer = Math.Max(c1, 1) To Math.Min(c2, dgv.ColumnCount)
                lst.Add(dgv.Columns(c - 1))
            Next
            Return lst
        End Function

        Public WriteOnly Property Lock As Boolean
            Set(ByVal value As Boolean)
                For Each cell In TargetCells()
                    cell.ReadOnly = value
                Next
            End Set
        End Property

        ''' <summary>The back colour of the cell or block (not of the control).</summary>
        Public Shadows Property BackColor As Color
            Get
                Dim lst = TargetCells()
                If lst.Count = 0 Then Return dgv.DefaultCellStyle.BackColor
                Return lst(0).InheritedStyle.BackColor
            End Get
            Set(ByVal value As Color)
                For Each cell In TargetCells()
                    cell.Style.BackColor = value
                Next
            End Set
        End Property

        Public WriteOnly Property TypeHAlign As FPUSpreadADO.TypeHAlignConstants
            Set(ByVal value As FPUSpreadADO.TypeHAlignConstants)
                ' The value is ignored and the alignment is always centred, whereas the real
                ' control also aligns cells left and right.
                Dim align = DataGridViewContentAlignment.MiddleCenter
                For Each dgvCol In TargetColumns()
                    dgvCol.DefaultCellStyle.Alignment = align
                Next
                For Each cell In TargetCells()
                    cell.Style.Alignment = align
                Next
            End Set
        End Property

        Public WriteOnly Property CellType As FPUSpreadADO.CellTypeConstants
            Set(ByVal value As FPUSpreadADO.CellTypeConstants)
                ' Any value turns the targeted cells into combo cells, whereas the real control
                ' gives them the cell type that the value names.
                For Each dgvCol In TargetColumns()
                    dgvCol.CellTemplate = NewComboCell()
                Next
                For Each cell In TargetCells()
                    If Not TypeOf cell Is DataGridViewComboBoxCell Then
                        Dim combo = NewComboCell()
                        Dim v = cell.Value
                        Dim ro = cell.ReadOnly
                        combo.Style = cell.Style
                        dgv.Rows(cell.RowIndex).Cells(cell.ColumnIndex) = combo
                        SetCellValue(combo, v)
                        combo.ReadOnly = ro
                    End If
                Next
            End Set
        End Property

        Private Function NewComboCell() As DataGridViewComboBoxCell
            Dim combo As New DataGridViewComboBoxCell
            combo.FlatStyle = FlatStyle.Flat
            Return combo
        End Function

        ''' <summary>Tab-separated items of the combo cell(s).</summary>
        Public WriteOnly Property TypeComboBoxList As String
            Set(ByVal value As String)
                For Each cell In TargetCells()
                    If TypeOf cell Is DataGridViewComboBoxCell Then
                        Dim combo = CType(cell, DataGridViewComboBoxCell)
                        Dim v = combo.Value
                        combo.Items.Clear()
                        If value <> "" Then combo.Items.AddRange(Split(value, vbTab))
                        SetCellValue(combo, v)
                    End If
                Next
            End Set
        End Property

        ''' <summary>Width in twips (15 to a pixel).</summary>
        Public Sub set_ColWidth(ByVal col As Integer, ByVal width As Single)
            ' The width is always read as twips, whatever UnitType holds, whereas the real control
            ' reads it in the unit that UnitType selects.
            If col < 1 Or col > dgv.ColumnCount Then Exit Sub
            dgv.Columns(col - 1).Width = Math.Max(CInt(width / 15), 5)
        End Sub

        ''' <summary>Puts the text in the cell; a combo cell takes it into its items when they lack it.</summary>
        Private Sub SetCellValue(ByVal cell As DataGridViewCell, ByVal value As Object)
            Dim s As String = If(value Is Nothing, "", CStr(value))
            blnInternal = True
            If TypeOf cell Is DataGridViewComboBoxCell Then
                Dim combo = CType(cell, DataGridViewComboBoxCell)
                If s <> "" AndAlso Not combo.Items.Contains(s) Then combo.Items.Add(s)
                cell.Value = If(s = "", Nothing, s)
            Else
                cell.Value = s
            End If
            blnInternal = False
        End Sub

        Public Sub SetText(ByVal col As Integer, ByVal row As Integer, ByVal value As Object)
            If col < 1 Or row < 0 Then Exit Sub
            If col > MaxCols Then MaxCols = col
            If row = 0 Then
                dgv.Columns(col - 1).HeaderText = If(value Is Nothing, "", CStr(value))
                Exit Sub
            End If
            If row > MaxRows Then MaxRows = row
            SetCellValue(dgv(col - 1, row - 1), value)
        End Sub

        ''' <summary>True when the cell holds text; value gets the text ("" outside the grid).</summary>
        Public Function GetText(ByVal col As Integer, ByVal row As Integer, ByRef value As Object) As Boolean
            value = ""
            If col < 1 Or col > dgv.ColumnCount Or row < 0 Or row > dgv.RowCount Then Return False
            If row = 0 Then
                value = dgv.Columns(col - 1).HeaderText
            Else
                value = If(dgv(col - 1, row - 1).Value Is Nothing, "", CStr(dgv(col - 1, row - 1).Value))
            End If
            Return CStr(value) <> ""
        End Function

        ''' <summary>arr(c, r): the first dimension goes across the columns from col, the second down the rows from row.</summary>
        Public Sub SetArray(ByVal col As Integer, ByVal row As Integer, ByVal arr As Object)
            Dim a As Array = CType(arr, Array)
            For i As Integer = a.GetLowerBound(0) To a.GetUpperBound(0)
                For j As Integer = a.GetLowerBound(1) To a.GetUpperBound(1)
                    SetText(col + i - a.GetLowerBound(0), row + j - a.GetLowerBound(1), a.GetValue(i, j))
                Next
            Next
        End Sub

        ''' <summary>Sorts rows row..row2 on the key column(s) (order 2 = descending); whole rows move, formats included.</summary>
        Public Sub Sort(ByVal col As Integer, ByVal row As Integer, ByVal col2 As Integer, ByVal row2 As Integer, ByVal sortBy As FPUSpreadADO.SortByConstants, ByVal sortKeys As Object, ByVal sortKeyOrders As Object)
            ' sortBy, col and col2 are ignored and whole rows are always sorted, whereas the real
            ' control can also sort columns.
            Dim keys As Object() = If(IsArray(sortKeys), CType(sortKeys, Array).Cast(Of Object).ToArray(), New Object() {sortKeys})
            Dim orders As Object() = If(IsArray(sortKeyOrders), CType(sortKeyOrders, Array).Cast(Of Object).ToArray(), New Object() {sortKeyOrders})
            row = Math.Max(row, 1)
            row2 = Math.Min(row2, dgv.RowCount)
            If row2 <= row Then Exit Sub
            dgv.EndEdit()
            Dim rows As New List(Of DataGridViewRow)
            For r As Integer = row To row2
                rows.Add(dgv.Rows(r - 1))
            Next
            Dim cmp As Comparison(Of DataGridViewRow) =
                Function(x, y)
                    For k As Integer = 0 To keys.Length - 1
                        Dim c As Integer = CInt(keys(k)) - 1
                        Dim n As Integer = String.Compare(CStr(x.Cells(c).Value), CStr(y.Cells(c).Value), StringComparison.CurrentCultureIgnoreCase)
                        If k < orders.Length AndAlso CInt(orders(k)) = 2 Then n = -n
                        If n <> 0 Then Return n
                    Next
                    Return x.Index.CompareTo(y.Index)
                End Function
            rows.Sort(cmp)
            For Each r In rows
                dgv.Rows.Remove(r)
            Next
            For i As Integer = 0 To rows.Count - 1
                dgv.Rows.Insert(row - 1 + i, rows(i))
            Next
        End Sub

        ' Clicking a column header sorts the data rows on that column, each click reversing the order.
        Private Sub dgv_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles dgv.ColumnHeaderMouseClick
            If UserColAction <> FPUSpreadADO.UserColActionConstants.UserColActionSort Then Exit Sub
            Sort(1, 1, MaxCols, DataRowCnt, FPUSpreadADO.SortByConstants.SortByRow, e.ColumnIndex + 1, If(blnSortAscending, 1, 2))
            blnSortAscending = Not blnSortAscending
        End Sub

        ' A pick in a combo cell's list is committed at once, as the grid's combo cells do. Arrow keys only
        ' move through the list (ending the edit there disposes the combo inside its own key handler);
        ' their pick is committed when the edit ends.
        Private Sub dgv_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles dgv.EditingControlShowing
            If TypeOf e.Control Is ComboBox Then
                RemoveHandler CType(e.Control, ComboBox).SelectionChangeCommitted, AddressOf Combo_SelectionChangeCommitted
                AddHandler CType(e.Control, ComboBox).SelectionChangeCommitted, AddressOf Combo_SelectionChangeCommitted
            End If
        End Sub

        Private Sub Combo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs)
            Dim cb = CType(sender, ComboBox)
            If Not dgv.IsCurrentCellInEditMode OrElse dgv.EditingControl IsNot cb Then Exit Sub
            If cb.SelectedIndex < 0 OrElse CStr(cb.SelectedItem) = CStr(dgv.CurrentCell.Value) Then Exit Sub
            Dim cell = dgv.CurrentCell
            blnInternal = True
            dgv.CommitEdit(DataGridViewDataErrorContexts.Commit)
            dgv.EndEdit()
            blnInternal = False
            RaiseEvent ComboSelChange(Me, New _DSpreadEvents_ComboSelChangeEvent(cell.ColumnIndex + 1, cell.RowIndex + 1))
        End Sub

        Private Sub dgv_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellValueChanged
            If blnInternal Or e.RowIndex < 0 Or e.ColumnIndex < 0 Then Exit Sub
            If TypeOf dgv(e.ColumnIndex, e.RowIndex) Is DataGridViewComboBoxCell Then
                RaiseEvent ComboSelChange(Me, New _DSpreadEvents_ComboSelChangeEvent(e.ColumnIndex + 1, e.RowIndex + 1))
            End If
        End Sub

        Private Sub dgv_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles dgv.DataError
            e.ThrowException = False
        End Sub

        ''' <summary>The inner grid. It hands each key to the cell's editor first; while a combo cell's list is
        ''' open, the key stays with the list (the arrow keys move through it, Enter picks).</summary>
        Private Class SpreadGridView
            Inherits DataGridView

            Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
                If TypeOf EditingControl Is ComboBox AndAlso CType(EditingControl, ComboBox).DroppedDown Then Return True
                Return MyBase.ProcessDataGridViewKey(e)
            End Function
        End Class

    End Class

End Namespace
