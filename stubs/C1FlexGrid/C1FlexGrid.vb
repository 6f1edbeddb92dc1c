' Small stand-in for the C1FlexGrid grid, written for this project from its callers: the cell table, cursor, selection, sorting, outline and editing.
Partial Public Class C1FlexGrid
    Inherits Control
    Implements ComponentModel.ISupportInitialize

    Private ReadOnly _styles As CellStyleCollection
    Private ReadOnly _rows As RowCollection
    Private ReadOnly _cols As ColumnCollection
    Private ReadOnly _tree As GridTree
    Private _row As Integer = -1, _col As Integer = -1, _anchorR As Integer = -1, _anchorC As Integer = -1
    ''' <summary>
    ''' Defaults to ListBox here; in C1FlexGrid the default is SelectionModeEnum.Default.
    ''' </summary>
    Private _selMode As SelectionModeEnum = SelectionModeEnum.ListBox
    Private _sortCol As Integer = -1, _sortOrder As SortFlags
    Private _ed As Control, _edR As Integer, _edC As Integer, _ending As Boolean

    Public Event BeforeEdit As EventHandler(Of RowColEventArgs)
    Public Event AfterEdit As EventHandler(Of RowColEventArgs)
    Public Event BeforeResizeColumn As EventHandler(Of RowColEventArgs)
    Public Event AfterResizeColumn As EventHandler(Of RowColEventArgs)
    Public Event BeforeResizeRow As EventHandler(Of RowColEventArgs)
    Public Event AfterResizeRow As EventHandler(Of RowColEventArgs)
    Public Event BeforeCollapse As EventHandler(Of RowColEventArgs)
    Public Event BeforeSelChange As EventHandler(Of RangeEventArgs)
    Public Event AfterSelChange As EventHandler(Of RangeEventArgs)
    Public Event BeforeRowColChange As EventHandler(Of RangeEventArgs)
    Public Event AfterRowColChange As EventHandler(Of RangeEventArgs)
    Public Event RowColChange As EventHandler
    Public Event BeforeSort As EventHandler(Of SortColEventArgs)
    Public Event AfterSort As EventHandler(Of SortColEventArgs)

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or
                 ControlStyles.UserPaint Or ControlStyles.Selectable, True)
        _controlStyles = CurrentControlStyles()
        ForeColor = SystemColors.WindowText
        _styles = New CellStyleCollection(Me)
        _rows = New RowCollection(Me)
        _cols = New ColumnCollection(Me)
        _tree = New GridTree(Me)
        _rows.Add()
        _cols.Add()
        InitView()
    End Sub

    ' StyleChanged tells of a change of the grid's ControlStyles, not of a new window (Mono raises it for each).
    Private _controlStyles As Integer

    Private Function CurrentControlStyles() As Integer
        Dim flags As Integer
        For Each s As ControlStyles In [Enum].GetValues(GetType(ControlStyles))
            If GetStyle(s) Then flags = flags Or s
        Next
        Return flags
    End Function

    Protected Overrides Sub OnStyleChanged(e As EventArgs)
        Dim flags As Integer = CurrentControlStyles()
        If flags = _controlStyles Then Return
        _controlStyles = flags
        MyBase.OnStyleChanged(e)
    End Sub

    ' Store-only settings (looks, designer strings, behaviours the callers only set).
    Public Property VisualStyle As VisualStyle
    Public Property ShowThemedHeaders As ShowThemedHeadersEnum
    ''' <summary>
    ''' Only stored here; in C1FlexGrid, AutoSearch makes the grid search the current column as the
    ''' user types.
    ''' </summary>
    Public Property AutoSearch As AutoSearchEnum
    ''' <summary>
    ''' Only stored here; in C1FlexGrid, True makes the grid handle the clipboard keys for copy,
    ''' cut, paste and delete.
    ''' </summary>
    Public Property AutoClipboard As Boolean
    Public Property AllowDragging As AllowDraggingEnum
    ''' <summary>
    ''' Only stored here; C1FlexGrid parses this string to define its cell styles.
    ''' </summary>
    Public Property StyleInfo As String
    ' The designer's columns, one a line as "Name|Caption|Width" (width 0: hidden), added after the fixed column;
    ' a line of another form is kept and adds nothing.
    Private _columnInfo As String
    Public Property ColumnInfo As String
        Get
            Return _columnInfo
        End Get
        Set(v As String)
            _columnInfo = v
            For Each line In If(v, "").Split(ChrW(10))
                Dim part = line.Trim().Split("|"c)
                If part.Length <> 3 Then Continue For
                Dim c = _cols.Add()
                c.Name = part(0) : c.Caption = part(1) : c.Width = CInt(part(2)) : c.Visible = c.Width > 0
            Next
        End Set
    End Property
    Public Property SubtotalPosition As SubtotalPositionEnum
    Public Property AllowEditing As Boolean = True
    Public Property AllowSorting As AllowSortingEnum = AllowSortingEnum.SingleColumn
    Public Property AllowResizing As AllowResizingEnum = AllowResizingEnum.Columns
    Public Property KeyActionEnter As KeyActionEnum = KeyActionEnum.MoveDown
    Public Property KeyActionTab As KeyActionEnum
    Public Property HighLight As HighLightEnum
    Public Property FocusRect As FocusRectEnum
    ''' <summary>
    ''' Only stored here; C1FlexGrid merges adjacent cells with equal content according to this
    ''' setting.
    ''' </summary>
    Public Property AllowMerging As AllowMergingEnum
    ''' <summary>
    ''' Only stored here; in C1FlexGrid, True stretches the last column to fill the grid's width.
    ''' </summary>
    Public Property ExtendLastCol As Boolean

    Public ReadOnly Property Rows As RowCollection
        Get
            Return _rows
        End Get
    End Property
    Public ReadOnly Property Cols As ColumnCollection
        Get
            Return _cols
        End Get
    End Property
    Public ReadOnly Property Styles As CellStyleCollection
        Get
            Return _styles
        End Get
    End Property
    Public ReadOnly Property Tree As GridTree
        Get
            Return _tree
        End Get
    End Property

    Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        Redraw = False
    End Sub
    Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        Redraw = True
    End Sub

    ' ---- cell data ----
    Default Public Property Item(row As Integer, col As Integer) As Object
        Get
            Return GetData(row, col)
        End Get
        Set(v As Object)
            SetData(row, col, v, True)
        End Set
    End Property
    Default Public Property Item(row As Integer, colName As String) As Object
        Get
            Return GetData(row, colName)
        End Get
        Set(v As Object)
            SetData(row, colName, v, True)
        End Set
    End Property
    Public Function GetData(row As Integer, col As Integer) As Object
        Dim v As Object = Nothing
        _rows(row).D.TryGetValue(_cols(col), v)
        Return v
    End Function
    Public Function GetData(row As Integer, colName As String) As Object
        Return GetData(row, ColIndex(colName))
    End Function
    ' With coerce the value is converted to the column's DataType; False when that fails (the value is kept as given).
    Public Function SetData(row As Integer, col As Integer, value As Object, coerce As Boolean) As Boolean
        Dim c = _cols(col), ok = True
        If coerce AndAlso row >= _rows.Fixed Then value = ToType(value, c.DataType, ok)
        _rows(row).D(c) = value
        Repaint()
        Return ok
    End Function
    Public Function SetData(row As Integer, colName As String, value As Object, coerce As Boolean) As Boolean
        Return SetData(row, ColIndex(colName), value, coerce)
    End Function
    Private Function ColIndex(name As String) As Integer
        Dim i = _cols.IndexOf(name)
        If i < 0 Then Throw New ArgumentException("No column named '" & name & "'.")
        Return i
    End Function
    Private Shared Function ToType(v As Object, t As Type, ByRef ok As Boolean) As Object
        If v Is Nothing OrElse t Is Nothing OrElse t Is GetType(Object) OrElse t.IsInstanceOfType(v) Then Return v
        If TypeOf v Is String AndAlso CStr(v) = "" Then Return Nothing
        Try
            Return System.Convert.ChangeType(v, t)
        Catch ex As Exception
            ok = False
            Return v
        End Try
    End Function
    Public Sub SetCellImage(row As Integer, col As Integer, img As Image)
        Dim r = _rows(row)
        If r.Img Is Nothing Then r.Img = New Dictionary(Of Column, Image)
        If img Is Nothing Then r.Img.Remove(_cols(col)) Else r.Img(_cols(col)) = img
        Repaint()
    End Sub
    Public Function GetCellRange(row As Integer, col As Integer) As CellRange
        Return New CellRange(Me, row, col, row, col)
    End Function

    ' The text a cell shows: its value through the cell, row or column Format.
    Friend Function CellText(ri As Integer, ci As Integer) As String
        Dim v = GetData(ri, ci)
        If v Is Nothing OrElse IsDBNull(v) Then Return ""
        Dim row = _rows.L(ri), col = _cols.L(ci), fmt As String = Nothing
        If ri >= _rows.Fixed Then
            For Each s In {CellStyleOf(row, col), row.Style, col.Style}
                If s IsNot Nothing AndAlso s.V.ContainsKey("Format") Then fmt = CStr(s.V("Format")) : Exit For
            Next
            If fmt Is Nothing Then fmt = col.Format
        End If
        If Not String.IsNullOrEmpty(fmt) AndAlso TypeOf v Is IFormattable Then
            Try
                Return DirectCast(v, IFormattable).ToString(fmt, Nothing)
            Catch ex As FormatException
            End Try
        End If
        Return v.ToString()
    End Function
    Friend Shared Function CellStyleOf(r As Row, c As Column) As CellStyle
        Dim s As CellStyle = Nothing
        If r.CellSt IsNot Nothing Then r.CellSt.TryGetValue(c, s)
        Return s
    End Function

    ' ---- cursor and selection ----
    Public Property SelectionMode As SelectionModeEnum
        Get
            Return _selMode
        End Get
        Set(v As SelectionModeEnum)
            _selMode = v
            SetFlags(_row, _row)
        End Set
    End Property
    ' Cursor row; -1 for none. Setting it selects that row alone.
    Public Property Row As Integer
        Get
            Return _row
        End Get
        Set(v As Integer)
            MoveTo(v, _col, 0, False)
        End Set
    End Property
    Public Property Col As Integer
        Get
            Return _col
        End Get
        Set(v As Integer)
            MoveTo(_row, v, 0, False)
        End Set
    End Property
    ' r1/c1 is the cursor, r2/c2 the other end of an extended selection.
    Public ReadOnly Property Selection As CellRange
        Get
            Return New CellRange(Me, _row, _col, _anchorR, _anchorC)
        End Get
    End Property
    Public ReadOnly Property CursorCell As CellRange
        Get
            Return New CellRange(Me, _row, _col, _row, _col)
        End Get
    End Property
    ' Select scrolls the cursor into view; setting Row or Col does not.
    Public Overloads Sub [Select](row As Integer, col As Integer)
        MoveTo(row, col, 0, True)
    End Sub
    Public Overloads Sub [Select](range As CellRange)
        _anchorR = Math.Min(range.r2, _rows.Count - 1) : _anchorC = range.c2
        MoveTo(range.r1, range.c1, 2, True)
    End Sub

    ' Moves the cursor (how: 0 = select the row alone, 1 = toggle it, 2 = extend from the anchor),
    ' raising BeforeSelChange, BeforeRowColChange (whose Cancel keeps the cursor where it is), AfterRowColChange, RowColChange and AfterSelChange.
    Friend Function MoveTo(r As Integer, c As Integer, how As Integer, ui As Boolean) As Boolean
        If r >= _rows.Count Then r = _rows.Count - 1
        Dim oldSel = Selection
        Dim a2 = If(how = 2 AndAlso _anchorR >= 0, _anchorR, r), c2 = If(how = 2 AndAlso _anchorR >= 0, _anchorC, c)
        Dim newSel As New CellRange(Me, r, c, a2, c2)
        Dim e As New RangeEventArgs(oldSel, newSel)
        RaiseEvent BeforeSelChange(Me, e)
        If e.Cancel Then Return False
        EndEdit(True)
        Dim prevR = _row, prevC = _col
        If prevR <> r OrElse prevC <> c Then
            RaiseEvent BeforeRowColChange(Me, e)
            If e.Cancel Then Repaint() : Return False
        End If
        _row = r : _col = c
        If ui AndAlso r >= 0 Then ShowCell(r, c)
        If prevR <> r OrElse prevC <> c Then
            RaiseEvent AfterRowColChange(Me, New RangeEventArgs(oldSel, newSel))
            RaiseEvent RowColChange(Me, EventArgs.Empty)
        End If
        If how = 1 AndAlso r >= _rows.Fixed AndAlso _selMode = SelectionModeEnum.ListBox Then
            _rows.L(r).Sel = Not _rows.L(r).Sel
            a2 = r : c2 = c
        ElseIf how = 2 Then
            SetFlags(r, a2)
        Else
            SetFlags(r, r)
        End If
        _anchorR = a2 : _anchorC = c2
        RaiseEvent AfterSelChange(Me, New RangeEventArgs(oldSel, Selection))
        Repaint()
        Return True
    End Function
    ' Row and ListBox modes flag the rows from r1 to r2; Cell mode flags none.
    Private Sub SetFlags(r1 As Integer, r2 As Integer)
        For Each r In _rows.L
            r.Sel = False
        Next
        If _selMode = SelectionModeEnum.Cell OrElse r1 < 0 OrElse r2 < 0 Then Return
        For k = Math.Max(_rows.Fixed, Math.Min(r1, r2)) To Math.Min(_rows.Count - 1, Math.Max(r1, r2))
            _rows.L(k).Sel = True
        Next
    End Sub
    ' Called after rows are removed, so the cursor stays inside the grid.
    Friend Sub ClampCursor()
        If _row >= _rows.Count Then _row = If(_rows.Count > _rows.Fixed, _rows.Count - 1, -1)
        If _anchorR >= _rows.Count Then _anchorR = _row
    End Sub

    ' ---- sorting ----
    ' Sorts the rows by one column; with outline nodes only the runs of plain rows between them are sorted.
    Public Sub Sort(flags As SortFlags, col As Integer)
        If col < 0 OrElse col >= _cols.Count Then Return
        Dim cmp As New RowComparer(Me, {col}, flags)
        Reorder(Sub(L)
                    Dim k = _rows.Fixed
                    While k < L.Count
                        Dim e = k
                        While e < L.Count AndAlso Not L(e).Node_
                            e += 1
                        End While
                        Dim seg = L.GetRange(k, e - k).OrderBy(Function(x) x, cmp).ToList()
                        For i = 0 To seg.Count - 1
                            L(k + i) = seg(i)
                        Next
                        k = e + 1
                    End While
                End Sub)
    End Sub
    ' Sorts the nodes of one level (each with the rows under it) inside their parents.
    Friend Sub SortNodes(level As Integer, order As SortFlags, col1 As Integer, col2 As Integer)
        Dim keys = {col1, col2}.Where(Function(c) c >= 0 AndAlso c < _cols.Count).Distinct().ToArray()
        Dim cmp As New RowComparer(Me, keys, order)
        Reorder(Sub(L)
                    Dim outp = L.Take(_rows.Fixed).ToList(), blocks As New List(Of List(Of Row))
                    Dim flush = Sub()
                                    For Each b In blocks.OrderBy(Function(x) x(0), cmp)
                                        outp.AddRange(b)
                                    Next
                                    blocks.Clear()
                                End Sub
                    For Each r In L.Skip(_rows.Fixed)
                        If r.Node_ AndAlso r.Lvl < level Then
                            flush() : outp.Add(r)
                        ElseIf r.Node_ AndAlso r.Lvl = level Then
                            blocks.Add(New List(Of Row) From {r})
                        ElseIf blocks.Count > 0 Then
                            blocks(blocks.Count - 1).Add(r)
                        Else
                            outp.Add(r)
                        End If
                    Next
                    flush()
                    L.Clear() : L.AddRange(outp)
                End Sub)
    End Sub
    ' Runs a reordering of the row list, keeping the cursor on the same row.
    Private Sub Reorder(work As Action(Of List(Of Row)))
        EndEdit(True)
        Dim cur = If(_row >= 0 AndAlso _row < _rows.Count, _rows.L(_row), Nothing)
        work(_rows.L)
        _rows.Renumber(0)
        If cur IsNot Nothing Then _row = cur.Idx
    End Sub
    ' A header click: BeforeSort (Handled skips the grid's own sort), the sort, AfterSort.
    Private Sub HeaderSort(c As Integer)
        If AllowSorting = AllowSortingEnum.None OrElse c < _cols.Fixed OrElse Not _cols(c).AllowSorting Then Return
        Dim order = If(c = _sortCol AndAlso _sortOrder = SortFlags.Ascending, SortFlags.Descending, SortFlags.Ascending)
        Dim e As New SortColEventArgs(c, order)
        RaiseEvent BeforeSort(Me, e)
        If e.Cancel Then Return
        If Not e.Handled Then Sort(order, c)
        _sortCol = c : _sortOrder = order
        RaiseEvent AfterSort(Me, New SortColEventArgs(c, order))
    End Sub

    ' ---- outline ----
    Friend Sub OnBeforeCollapse(e As RowColEventArgs)
        RaiseEvent BeforeCollapse(Me, e)
    End Sub
    Friend Function HasKids(ri As Integer) As Boolean
        Dim r = _rows.L(ri)
        Return ri + 1 < _rows.Count AndAlso (Not _rows.L(ri + 1).Node_ OrElse _rows.L(ri + 1).Lvl > r.Lvl)
    End Function
    ' Removes the rows that Subtotal added.
    Public Sub Subtotal(agg As AggregateEnum)
        ' agg is not read: every call removes the subtotal rows, which C1FlexGrid does only for
        ' AggregateEnum.Clear.
        Dim keep = _rows.L.Where(Function(r) Not r.IsSubtotal).ToList()
        For Each r In _rows.L.Where(Function(x) x.IsSubtotal)
            r.Idx = -1 : r.Sel = False
        Next
        _rows.L.Clear() : _rows.L.AddRange(keep)
        _rows.Renumber(0)
        ClampCursor()
    End Sub
    ' Puts a node row of the given level above (or below) each run of rows with one value in groupOn,
    ' holding the caption and the aggregate of totalOn. Later calls reuse the rows for other totalOn columns.
    Public Sub Subtotal(agg As AggregateEnum, level As Integer, groupOn As Integer, totalOn As Integer, caption As String)
        If agg = AggregateEnum.Clear Then Subtotal(agg) : Return
        Dim L = _rows.L, k = _rows.Fixed, above = SubtotalPosition = SubtotalPositionEnum.AboveData
        While k < L.Count
            If L(k).IsSubtotal Then k += 1 : Continue While
            Dim key = If(groupOn >= 0, GetData(k, groupOn), Nothing), e = k
            While e < L.Count AndAlso Not L(e).IsSubtotal AndAlso (groupOn < 0 OrElse RowComparer.Compare(GetData(e, groupOn), key) = 0)
                e += 1
            End While
            Dim s As Row, at = If(above, k - 1, e)
            If at >= _rows.Fixed AndAlso at < L.Count AndAlso L(at).IsSubtotal AndAlso L(at).Lvl = level Then
                s = L(at)
            Else
                s = _rows.Insert(If(above, k, e))
                s.IsSubtotal = True : s.Node_ = True : s.Lvl = level
                s.Style = If(_styles("Subtotal" & level), _styles.Item(CellStyleEnum.Subtotal0))
                If above Then k += 1 : e += 1
                Dim capCol = If(groupOn >= 0, groupOn, Math.Max(_tree.Column, _cols.Fixed))
                Dim cap = If(caption, "")
                If capCol < _cols.Count Then SetData(s.Idx, capCol, If(cap.Contains("{0}"), String.Format(cap, key), cap & System.Convert.ToString(key)), False)
            End If
            If totalOn >= 0 AndAlso totalOn < _cols.Count Then SetData(s.Idx, totalOn, Aggregate(agg, k, e, totalOn), True)
            k = If(above, e, e + 1)
        End While
        Changed()
    End Sub
    Private Function Aggregate(agg As AggregateEnum, r1 As Integer, r2 As Integer, col As Integer) As Object
        Dim n = 0, nums = 0, sum = 0.0, mx = Double.MinValue, mn = Double.MaxValue
        For i = r1 To r2 - 1
            Dim v = GetData(i, col)
            If v Is Nothing OrElse IsDBNull(v) OrElse v.ToString() = "" Then Continue For
            n += 1
            If IsNumeric(v) Then
                Dim d = CDbl(v)
                nums += 1 : sum += d : mx = Math.Max(mx, d) : mn = Math.Min(mn, d)
            End If
        Next
        Select Case agg
            Case AggregateEnum.Count : Return n
            Case AggregateEnum.None : Return Nothing
        End Select
        If nums = 0 Then Return Nothing
        Select Case agg
            Case AggregateEnum.Average : Return sum / nums
            Case AggregateEnum.Max : Return mx
            Case AggregateEnum.Min : Return mn
        End Select
        ' Any other AggregateEnum value, such as Std, Var or Percent, gives the plain sum here,
        ' whereas C1FlexGrid computes that statistic.
        Return sum
    End Function

    ' ---- editing ----
    Public ReadOnly Property Editor As Control
        Get
            Return _ed
        End Get
    End Property
    ' Opens an editor on the cursor cell (a ComboBox when the column has a ComboList); a Boolean cell is toggled at once.
    Public Function StartEditing() As Boolean
        Dim r = _row, c = _col
        If _ed IsNot Nothing Then Return True
        If Not AllowEditing OrElse r < _rows.Fixed OrElse r >= _rows.Count OrElse c < _cols.Fixed OrElse c >= _cols.Count Then Return False
        If Not _cols(c).AllowEditing OrElse _rows(r).IsSubtotal Then Return False
        Dim e As New RowColEventArgs(r, c)
        RaiseEvent BeforeEdit(Me, e)
        If e.Cancel Then Return False
        Dim v = GetData(r, c), col = _cols(c)
        If TypeOf v Is Boolean OrElse col.DataType Is GetType(Boolean) Then
            SetData(r, c, Not (TypeOf v Is Boolean AndAlso CBool(v)), True)
            RaiseEvent AfterEdit(Me, New RowColEventArgs(r, c))
            Return True
        End If
        If Not String.IsNullOrEmpty(col.ComboList) Then
            Dim cb As New ComboBox
            cb.Items.AddRange(col.ComboList.Split("|"c))
            _ed = cb
        Else
            _ed = New TextBox
        End If
        _ed.Font = _styles.Editor.Font
        _ed.Text = If(v Is Nothing OrElse IsDBNull(v), "", v.ToString())
        _edR = r : _edC = c
        _ed.Bounds = GetCellRect(r, c)
        AddHandler _ed.KeyDown, AddressOf EditorKeyDown
        AddHandler _ed.LostFocus, Sub() EndEdit(True)
        Controls.Add(_ed)
        _ed.BringToFront()
        _ed.Focus()
        Return True
    End Function
    Public Function FinishEditing() As Boolean
        EndEdit(True)
        Return True
    End Function
    ' Closes the editor; with commit its text goes into the cell and AfterEdit is raised.
    Friend Sub EndEdit(commit As Boolean)
        If _ed Is Nothing OrElse _ending Then Return
        _ending = True
        Try
            Dim ed = _ed, hadFocus = ed.ContainsFocus
            _ed = Nothing
            If commit Then SetData(_edR, _edC, ed.Text, True)
            Controls.Remove(ed)
            ed.Dispose()
            If hadFocus Then Focus()
            If commit Then RaiseEvent AfterEdit(Me, New RowColEventArgs(_edR, _edC))
        Finally
            _ending = False
        End Try
    End Sub
    ''' <summary>
    ''' Only Escape and Enter are handled, and KeyActionTab is never read, so a Tab in the editor
    ''' does not move the cursor as it does in C1FlexGrid when KeyActionTab is MoveAcross.
    ''' </summary>
    Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            EndEdit(False)
        ElseIf e.KeyCode = Keys.Enter Then
            EndEdit(True)
            ' Only MoveDown is acted on; C1FlexGrid also moves the cursor for other KeyActionEnter
            ' values, such as MoveAcross.
            If KeyActionEnter = KeyActionEnum.MoveDown Then MoveTo(NextRow(_row, 1), _col, 0, True)
        Else
            Return
        End If
        e.Handled = True
    End Sub
End Class

' Orders rows by the values of some columns: empty first, numbers by value, like types by CompareTo, else by text.
Friend Class RowComparer
    Implements IComparer(Of Row)
    Private _g As C1FlexGrid, _cols() As Integer, _desc As Boolean
    Sub New(g As C1FlexGrid, cols() As Integer, order As SortFlags)
        _g = g : _cols = cols : _desc = (order And SortFlags.Descending) <> 0
    End Sub
    Public Function CompareRows(a As Row, b As Row) As Integer Implements IComparer(Of Row).Compare
        For Each c In _cols
            Dim r = Compare(_g.GetData(a.Idx, c), _g.GetData(b.Idx, c))
            If r <> 0 Then Return If(_desc, -r, r)
        Next
        Return 0
    End Function
    Friend Shared Function Compare(x As Object, y As Object) As Integer
        Dim ex = x Is Nothing OrElse IsDBNull(x) OrElse x.ToString() = "", ey = y Is Nothing OrElse IsDBNull(y) OrElse y.ToString() = ""
        If ex OrElse ey Then Return If(ex, If(ey, 0, -1), 1)
        If IsNum(x) AndAlso IsNum(y) Then Return CDbl(x).CompareTo(CDbl(y))
        If x.GetType() Is y.GetType() AndAlso TypeOf x Is IComparable Then Return DirectCast(x, IComparable).CompareTo(y)
        Return String.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCultureIgnoreCase)
    End Function
    Friend Shared Function IsNum(v As Object) As Boolean
        Dim t = Type.GetTypeCode(v.GetType())
        Return t >= TypeCode.SByte AndAlso t <= TypeCode.Decimal
    End Function
End Class
