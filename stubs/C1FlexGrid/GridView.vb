' Small stand-in for the C1FlexGrid grid, written for this project from its callers: layout, scrolling, painting, mouse and keys.
Partial Public Class C1FlexGrid
    Private Const Indent As Integer = 12
    Private _redraw As Boolean = True, _dirty As Boolean = True, _syncing As Boolean, _needV As Boolean, _needH As Boolean
    Private ReadOnly _vis As New List(Of Integer), _hc As New List(Of Integer)
    Private _topR As Row, _leftPos As Integer, _maxTop As Integer, _maxLeft As Integer
    Private ReadOnly _vs As New VScrollBar, _hs As New HScrollBar
    Private _drag As Integer, _dragIdx As Integer, _dragFrom As Integer, _dragSize As Integer, _down As HitTestInfo, _curSet As Boolean

    Private Sub InitView()
        _vs.Dock = DockStyle.Right : _hs.Dock = DockStyle.Bottom
        _vs.Visible = False : _hs.Visible = False
        AddHandler _vs.ValueChanged, Sub() If Not _syncing Then SetTop(_vs.Value)
        AddHandler _hs.ValueChanged, Sub() If Not _syncing Then SetLeft(_hs.Value)
        Controls.Add(_vs) : Controls.Add(_hs)
    End Sub

    ' False holds back repaints while the grid is being filled.
    Public Property Redraw As Boolean
        Get
            Return _redraw
        End Get
        Set(v As Boolean)
            _redraw = v
            If v Then Changed()
        End Set
    End Property
    Friend Sub Repaint()
        If _redraw Then Invalidate()
    End Sub
    ' Rows, columns, sizes or the outline changed: lay out again before the next use.
    Friend Sub Changed()
        _dirty = True
        Repaint()
    End Sub
    Protected Overrides Sub OnResize(e As EventArgs)
        Changed()
        MyBase.OnResize(e)
    End Sub

    ' Works out which rows show (collapsed nodes hide the rows under them) and the scroll ranges.
    Friend Sub EnsureLayout()
        If Not _dirty Then Return
        _dirty = False
        _vis.Clear() : _hc.Clear()
        Dim open As New List(Of Row)
        For k = 0 To _rows.Count - 1
            Dim r = _rows.L(k)
            r.Hidden = False
            If k < _rows.Fixed Then Continue For
            If r.Node_ Then
                While open.Count > 0 AndAlso open(open.Count - 1).Lvl >= r.Lvl
                    open.RemoveAt(open.Count - 1)
                End While
            End If
            If open.Count > 0 Then r.Hidden = open(open.Count - 1).Hidden OrElse Not open(open.Count - 1).Expand
            If r.Node_ Then open.Add(r)
            If Not r.Hidden Then _vis.Add(k)
        Next
        For c = _cols.Fixed To _cols.Count - 1
            If _cols.L(c).WidthDisplay > 0 Then _hc.Add(c)
        Next
        Dim cs = ClientSize, fh = FixedH(), fw = FixedW()
        Dim th = fh + _vis.Sum(Function(k) _rows.L(k).HeightDisplay), tw = fw + _hc.Sum(Function(c) _cols.L(c).WidthDisplay)
        _needH = tw > cs.Width
        _needV = th > cs.Height - If(_needH, _hs.Height, 0)
        _needH = tw > cs.Width - If(_needV, _vs.Width, 0)
        _maxTop = FitBack(_vis.Count - 1, cs.Height - If(_needH, _hs.Height, 0) - fh, True)
        _maxLeft = FitBack(_hc.Count - 1, cs.Width - If(_needV, _vs.Width, 0) - fw, False)
        _syncing = True
        _vs.Visible = _needV : _hs.Visible = _needH
        _vs.Maximum = Math.Max(0, _vis.Count - 1) : _vs.LargeChange = Math.Max(1, _vis.Count - _maxTop) : _vs.Value = TopPos()
        _hs.Maximum = Math.Max(0, _hc.Count - 1) : _hs.LargeChange = Math.Max(1, _hc.Count - _maxLeft) : _hs.Value = LeftPos()
        _syncing = False
    End Sub
    Private Function FixedH() As Integer
        Return _rows.L.Take(_rows.Fixed).Sum(Function(r) r.HeightDisplay)
    End Function
    Private Function FixedW() As Integer
        Return _cols.L.Take(_cols.Fixed).Sum(Function(c) c.WidthDisplay)
    End Function
    ' The first scroll position from which the items up to position p still fit in avail pixels.
    Private Function FitBack(p As Integer, avail As Integer, rows As Boolean) As Integer
        If p < 0 Then Return 0
        Dim size As Func(Of Integer, Integer) = Function(i) If(rows, _rows.L(_vis(i)).HeightDisplay, _cols.L(_hc(i)).WidthDisplay)
        Dim acc = size(p), t = p
        While t > 0 AndAlso acc + size(t - 1) <= avail
            t -= 1 : acc += size(t)
        End While
        Return t
    End Function
    Private Function ViewRect() As Rectangle
        EnsureLayout()
        Dim r = ClientRectangle
        If _needV Then r.Width -= _vs.Width
        If _needH Then r.Height -= _hs.Height
        Return r
    End Function

    ' ---- scrolling ----
    Private Function TopPos() As Integer
        EnsureLayout()
        If _topR Is Nothing OrElse _topR.Idx < 0 Then Return 0
        Dim p = _vis.BinarySearch(_topR.Idx)
        Return Math.Max(0, Math.Min(If(p < 0, Not p, p), _maxTop))
    End Function
    Private Function LeftPos() As Integer
        Return Math.Max(0, Math.Min(_leftPos, _maxLeft))
    End Function
    ''' <summary>
    ''' Scrolling here moves by whole rows and whole columns, unlike C1FlexGrid, whose
    ''' ScrollPosition is counted in pixels.
    ''' </summary>
    Private Sub SetTop(p As Integer)
        EnsureLayout()
        p = Math.Max(0, Math.Min(p, _maxTop))
        _topR = If(p < _vis.Count, _rows.L(_vis(p)), Nothing)
        _syncing = True
        If p <= _vs.Maximum Then _vs.Value = p
        _syncing = False
        Repaint()
    End Sub
    Private Sub SetLeft(p As Integer)
        EnsureLayout()
        _leftPos = Math.Max(0, Math.Min(p, _maxLeft))
        _syncing = True
        If _leftPos <= _hs.Maximum Then _hs.Value = _leftPos
        _syncing = False
        Repaint()
    End Sub
    ' First scrollable row on screen.
    Public Property TopRow As Integer
        Get
            EnsureLayout()
            Return If(_vis.Count = 0, _rows.Fixed, _vis(TopPos()))
        End Get
        Set(v As Integer)
            EnsureLayout()
            Dim p = _vis.BinarySearch(v)
            SetTop(If(p < 0, Not p, p))
        End Set
    End Property
    ' Last row on screen, even if cut off.
    Public ReadOnly Property BottomRow As Integer
        Get
            Dim last = RowStrip(ViewRect().Height).Last()
            Return If(last(0) < _rows.Fixed, TopRow, last(0))
        End Get
    End Property
    Public Property LeftCol As Integer
        Get
            EnsureLayout()
            Return If(_hc.Count = 0, _cols.Fixed, _hc(LeftPos()))
        End Get
        Set(v As Integer)
            EnsureLayout()
            Dim p = _hc.BinarySearch(v)
            SetLeft(If(p < 0, Not p, p))
        End Set
    End Property
    ' Scrolls so that the cell is fully on screen.
    Public Sub ShowCell(row As Integer, col As Integer)
        Dim v = ViewRect(), p As Integer
        If row >= _rows.Fixed Then
            p = _vis.BinarySearch(row)
            If p >= 0 AndAlso p < TopPos() Then
                SetTop(p)
            ElseIf p >= 0 Then
                Dim t = FitBack(p, v.Height - FixedH(), True)
                If TopPos() < t Then SetTop(t)
            End If
        End If
        If col >= _cols.Fixed Then
            p = _hc.BinarySearch(col)
            If p >= 0 AndAlso p < LeftPos() Then
                SetLeft(p)
            ElseIf p >= 0 Then
                Dim t = FitBack(p, v.Width - FixedW(), False)
                If LeftPos() < t Then SetLeft(t)
            End If
        End If
    End Sub
    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        SetTop(TopPos() - Math.Sign(e.Delta) * 3)
        MyBase.OnMouseWheel(e)
    End Sub

    ' ---- geometry ----
    ' Rows on screen as {index, y, height, scroll position (-1 for fixed rows)}.
    Friend Function RowStrip(h As Integer) As List(Of Integer())
        EnsureLayout()
        Dim l As New List(Of Integer()), y = 0
        For k = 0 To Math.Min(_rows.Fixed, _rows.Count) - 1
            l.Add({k, y, _rows.L(k).HeightDisplay, -1})
            y += _rows.L(k).HeightDisplay
        Next
        For p = TopPos() To _vis.Count - 1
            If y >= h Then Exit For
            Dim hh = _rows.L(_vis(p)).HeightDisplay
            l.Add({_vis(p), y, hh, p})
            y += hh
        Next
        Return l
    End Function
    ' Visible columns as {index, x, width}; on screen (scroll) from LeftCol with ExtendLastCol, else all of them.
    Friend Function ColStrip(w As Integer, scroll As Boolean) As List(Of Integer())
        Dim l As New List(Of Integer()), x = 0, lc = LeftCol, lastVis = _cols.L.FindLastIndex(Function(c) c.Visible)
        For k = 0 To _cols.Count - 1
            If Not _cols.L(k).Visible OrElse (scroll AndAlso k >= _cols.Fixed AndAlso k < lc) Then Continue For
            If scroll AndAlso x >= w Then Exit For
            l.Add({k, x, _cols.L(k).WidthDisplay})
            x += _cols.L(k).WidthDisplay
        Next
        If scroll AndAlso ExtendLastCol AndAlso l.Count > 0 AndAlso l.Last()(0) = lastVis AndAlso x < w Then l.Last()(2) += w - x
        Return l
    End Function
    Public Function GetCellRect(row As Integer, col As Integer) As Rectangle
        EnsureLayout()
        Dim y = 0, x = 0
        If row < _rows.Fixed Then
            For k = 0 To row - 1
                y += _rows.L(k).HeightDisplay
            Next
        Else
            y = FixedH()
            Dim p = _vis.BinarySearch(row), t = TopPos()
            If p < 0 Then p = Not p
            For k = t To p - 1
                y += _rows.L(_vis(k)).HeightDisplay
            Next
            For k = p To t - 1
                y -= _rows.L(_vis(k)).HeightDisplay
            Next
        End If
        If col < _cols.Fixed Then
            For k = 0 To col - 1
                x += _cols.L(k).WidthDisplay
            Next
        Else
            x = FixedW()
            Dim lc = LeftCol
            For k = lc To col - 1
                x += _cols.L(k).WidthDisplay
            Next
            For k = col To lc - 1
                x -= _cols.L(k).WidthDisplay
            Next
        End If
        Return New Rectangle(x, y, _cols.L(col).WidthDisplay, _rows.L(row).HeightDisplay)
    End Function
    ' The cell under a point; -1 for a row or column outside the cells.
    Public Function HitTest(x As Integer, y As Integer) As HitTestInfo
        Dim v = ViewRect(), r = -1, c = -1
        If v.Contains(x, y) Then
            For Each a In RowStrip(v.Height)
                If y >= a(1) AndAlso y < a(1) + a(2) Then r = a(0)
            Next
            For Each a In ColStrip(v.Width, True)
                If x >= a(1) AndAlso x < a(1) + a(2) Then c = a(0)
            Next
        End If
        Return New HitTestInfo(r, c)
    End Function
    Public ReadOnly Property MouseRow As Integer
        Get
            Dim p = PointToClient(MousePosition)
            Return HitTest(p.X, p.Y).Row
        End Get
    End Property
    Public ReadOnly Property MouseCol As Integer
        Get
            Dim p = PointToClient(MousePosition)
            Return HitTest(p.X, p.Y).Column
        End Get
    End Property
    Public Sub AutoSizeCols(col1 As Integer, col2 As Integer, extra As Integer)
        Using g = CreateGraphics()
            For c = Math.Max(0, col1) To Math.Min(col2, _cols.Count - 1)
                If Not _cols.L(c).Visible Then Continue For
                Dim w = 0
                For r = 0 To _rows.Count - 1
                    Dim img = ImageOf(_rows.L(r), c)
                    w = Math.Max(w, CInt(g.MeasureString(CellText(r, c), StyleAt(r, c, 0, False).Font).Width) + 4 + If(img Is Nothing, 0, img.Width))
                Next
                _cols.L(c).Width = w + extra
            Next
        End Using
    End Sub
    Public Sub AutoSizeRows()
        Using g = CreateGraphics()
            For r = 0 To _rows.Count - 1
                Dim h = _rows.MinSize
                For c = 0 To _cols.Count - 1
                    If Not _cols.L(c).Visible Then Continue For
                    Dim s = StyleAt(r, c, 0, False), img = ImageOf(_rows.L(r), c)
                    h = Math.Max(h, CInt(g.MeasureString(CellText(r, c) & " ", s.Font, If(s.WordWrap, Math.Max(1, _cols.L(c).WidthDisplay - 4), 100000)).Height) + 4)
                    If img IsNot Nothing Then h = Math.Max(h, img.Height + 2)
                Next
                _rows.L(r).Height = h
            Next
        End Using
    End Sub

    ' ---- painting ----
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim v = ViewRect()
        e.Graphics.SetClip(v)
        PaintCells(e.Graphics, RowStrip(v.Height), ColStrip(v.Width, True), HighLight = HighLightEnum.Always)
        If FocusRect <> FocusRectEnum.None AndAlso _ed Is Nothing AndAlso _row >= 0 AndAlso _col >= 0 AndAlso _row < _rows.Count AndAlso _col < _cols.Count Then
            Dim rc = GetCellRect(_row, _col)
            rc.Inflate(-1, -1)
            ControlPaint.DrawFocusRectangle(e.Graphics, rc)
        End If
        e.Graphics.ResetClip()
        If _ed IsNot Nothing Then _ed.Bounds = GetCellRect(_edR, _edC)
        MyBase.OnPaint(e)
    End Sub
    ' Draws the given rows and columns: backgrounds and borders first, then images and text
    ' (text may spill into empty cells on rows that allow merging).
    Friend Sub PaintCells(g As Graphics, rows As List(Of Integer()), cols As List(Of Integer()), hilite As Boolean)
        Dim prev = -1
        For Each a In rows
            Dim ri = a(0), row = _rows.L(ri), st(cols.Count - 1) As CellStyle
            For i = 0 To cols.Count - 1
                st(i) = StyleAt(ri, cols(i)(0), a(3), hilite)
                Dim rc As New Rectangle(cols(i)(1), a(1), cols(i)(2), a(2))
                If rc.Width <= 0 OrElse rc.Height <= 0 Then Continue For
                Using b As New SolidBrush(st(i).BackColor)
                    g.FillRectangle(b, rc)
                End Using
                DrawBorder(g, st(i), rc)
            Next
            For i = 0 To cols.Count - 1
                Dim ci = cols(i)(0), rc As New Rectangle(cols(i)(1), a(1), cols(i)(2), a(2))
                If rc.Height <= 0 Then Exit For
                ' Under RestrictCols, equal values in a merging column only lose their repeated
                ' text here, and each cell keeps its own background and border; C1FlexGrid draws
                ' such a run as one merged cell.
                If AllowMerging = AllowMergingEnum.RestrictCols AndAlso _cols.L(ci).AllowMerging AndAlso prev >= _rows.Fixed AndAlso
                   RowComparer.Compare(GetData(prev, ci), GetData(ri, ci)) = 0 Then Continue For
                Dim text = CellText(ri, ci)
                If AllowMerging = AllowMergingEnum.Spill AndAlso row.AllowMerging AndAlso text <> "" Then
                    Dim need = g.MeasureString(text, st(i).Font).Width + 4, j = i + 1
                    While rc.Width < need AndAlso j < cols.Count AndAlso CellText(ri, cols(j)(0)) = "" AndAlso ImageOf(row, cols(j)(0)) Is Nothing
                        rc.Width += cols(j)(2) : j += 1
                    End While
                End If
                If rc.Width > 0 Then DrawContent(g, ri, ci, text, st(i), rc)
            Next
            If ri >= _rows.Fixed Then prev = ri
        Next
    End Sub
    ' The style a cell is drawn with: cell, row and column styles over the base style (Fixed, Normal or Alternate).
    Private Function StyleAt(ri As Integer, ci As Integer, pos As Integer, hilite As Boolean) As CellStyle
        Dim row = _rows.L(ri), col = _cols.L(ci), cs = CellStyleOf(row, col)
        If ri < _rows.Fixed OrElse ci < _cols.Fixed Then Return CellStyle.Merge("", cs, row.StyleFixed, col.StyleFixed, _styles.Fixed)
        Dim s = CellStyle.Merge("", cs, row.Style, col.Style, If(pos Mod 2 = 1, _styles.Alternate, _styles.Normal))
        If col.HasAlign AndAlso Not {cs, row.Style, col.Style}.Any(Function(x) x IsNot Nothing AndAlso x.V.ContainsKey("TextAlign")) Then s.V("TextAlign") = col.Align
        If hilite AndAlso row.Sel Then s.V("BackColor") = _styles.Highlight.BackColor : s.V("ForeColor") = _styles.Highlight.ForeColor
        Return s
    End Function
    Private Shared Function ImageOf(r As Row, ci As Integer) As Image
        Dim img As Image = Nothing
        If r.Img IsNot Nothing Then r.Img.TryGetValue(r.G.Cols(ci), img)
        Return img
    End Function
    Private Shared Sub DrawBorder(g As Graphics, s As CellStyle, rc As Rectangle)
        Select Case s.Border.Style
            Case BorderStyleEnum.None
            Case BorderStyleEnum.Raised : ControlPaint.DrawBorder3D(g, rc, Border3DStyle.RaisedInner)
            Case BorderStyleEnum.Inset : ControlPaint.DrawBorder3D(g, rc, Border3DStyle.SunkenOuter)
            Case BorderStyleEnum.Groove : ControlPaint.DrawBorder3D(g, rc, Border3DStyle.Etched)
            Case Else
                Using p As New Pen(s.Border.Color, Math.Max(1, s.Border.Width))
                    If s.Border.Style = BorderStyleEnum.Dotted Then p.DashStyle = Drawing2D.DashStyle.Dot
                    g.DrawLine(p, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1)
                    g.DrawLine(p, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1)
                    If s.Border.Style = BorderStyleEnum.Double Then g.DrawLine(p, rc.Left, rc.Bottom - 3, rc.Right - 1, rc.Bottom - 3)
                End Using
        End Select
    End Sub
    ' Outline glyph (tree column), check box (Boolean values), image, then text.
    Private Sub DrawContent(g As Graphics, ri As Integer, ci As Integer, text As String, s As CellStyle, rc As Rectangle)
        Dim row = _rows.L(ri), col = _cols.L(ci), fixedCell = ri < _rows.Fixed OrElse ci < _cols.Fixed
        If ci = _tree.Column AndAlso row.Node_ AndAlso Not fixedCell Then
            Dim ind = row.Lvl * Indent
            If HasKids(ri) Then
                Dim b As New Rectangle(rc.X + ind + 2, rc.Y + (rc.Height - 9) \ 2, 8, 8)
                g.FillRectangle(Brushes.White, b)
                g.DrawRectangle(Pens.Gray, b)
                g.DrawLine(Pens.Black, b.X + 2, b.Y + 4, b.Right - 2, b.Y + 4)
                If Not row.Expand Then g.DrawLine(Pens.Black, b.X + 4, b.Y + 2, b.X + 4, b.Bottom - 2)
            End If
            rc.X += ind + 14 : rc.Width -= ind + 14
        End If
        Dim v = GetData(ri, ci)
        If TypeOf v Is Boolean AndAlso Not fixedCell Then
            ControlPaint.DrawCheckBox(g, New Rectangle(rc.X + (rc.Width - 13) \ 2, rc.Y + (rc.Height - 13) \ 2, 13, 13),
                                      If(CBool(v), ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
            Return
        End If
        Dim img = ImageOf(row, ci)
        If img IsNot Nothing AndAlso img.Width > 0 AndAlso img.Height > 0 Then
            Dim f = Math.Min(1.0, Math.Min(rc.Width / img.Width, rc.Height / img.Height))
            Dim w = CInt(img.Width * f), h = CInt(img.Height * f)
            Dim center = If(fixedCell, col.ImageAlignFixed, col.ImageAlign) = ImageAlignEnum.CenterCenter AndAlso (Not col.ImageAndText OrElse text = "")
            g.DrawImage(img, New Rectangle(If(center, rc.X + (rc.Width - w) \ 2, rc.X + 1), rc.Y + (rc.Height - h) \ 2, w, h))
            If Not col.ImageAndText Then Return
            rc.X += w + 2 : rc.Width -= w + 2
        End If
        If text = "" Then Return
        Using sf As New StringFormat, b As New SolidBrush(s.ForeColor)
            sf.Alignment = CType(s.TextAlign, StringAlignment)
            sf.LineAlignment = StringAlignment.Center
            sf.Trimming = StringTrimming.EllipsisCharacter
            If Not s.WordWrap Then sf.FormatFlags = StringFormatFlags.NoWrap
            g.DrawString(text, s.Font, b, New RectangleF(rc.X + 2, rc.Y, rc.Width - 4, rc.Height), sf)
        End Using
    End Sub

    ' ---- mouse ----
    ' {1, column} near a column's right edge in the header, {2, row} near a row's bottom edge in the fixed column, else {0, -1}.
    Private Function ResizeTarget(x As Integer, y As Integer) As Integer()
        Dim v = ViewRect()
        If y < FixedH() AndAlso (AllowResizing And AllowResizingEnum.Columns) <> 0 Then
            For Each a In ColStrip(v.Width, True)
                If Math.Abs(x - a(1) - a(2)) <= 3 AndAlso _cols.L(a(0)).AllowResizing Then Return {1, a(0)}
            Next
        End If
        If x < FixedW() AndAlso (AllowResizing And AllowResizingEnum.Rows) <> 0 Then
            For Each a In RowStrip(v.Height)
                If Math.Abs(y - a(1) - a(2)) <= 2 AndAlso _rows.L(a(0)).AllowResizing Then Return {2, a(0)}
            Next
        End If
        Return {0, -1}
    End Function
    ' A click on a node's +/- box in the tree column opens or closes it.
    Private Function ToggleGlyph(h As HitTestInfo, x As Integer) As Boolean
        If h.Column <> _tree.Column OrElse Not _rows.L(h.Row).Node_ OrElse Not HasKids(h.Row) Then Return False
        Dim left = GetCellRect(h.Row, h.Column).X + _rows.L(h.Row).Lvl * Indent
        If x < left OrElse x >= left + 14 Then Return False
        Dim n = _rows.L(h.Row).Node
        n.Expanded = Not n.Expanded
        Return True
    End Function
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If Not ContainsFocus Then Focus()
        Dim h = HitTest(e.X, e.Y), t = ResizeTarget(e.X, e.Y)
        _down = h
        If e.Button = MouseButtons.Left AndAlso t(0) <> 0 Then
            Dim a = If(t(0) = 1, New RowColEventArgs(-1, t(1)), New RowColEventArgs(t(1), -1))
            If t(0) = 1 Then RaiseEvent BeforeResizeColumn(Me, a) Else RaiseEvent BeforeResizeRow(Me, a)
            If Not a.Cancel Then
                _drag = t(0) : _dragIdx = t(1) : _dragFrom = If(t(0) = 1, e.X, e.Y)
                _dragSize = If(t(0) = 1, _cols.L(t(1)).WidthDisplay, _rows.L(t(1)).HeightDisplay)
            End If
        ElseIf e.Button = MouseButtons.Left AndAlso h.Row >= _rows.Fixed AndAlso h.Column >= 0 AndAlso Not ToggleGlyph(h, e.X) Then
            Dim c = h.Column, how = 0
            If _selMode <> SelectionModeEnum.Cell Then
                If c < _cols.Fixed Then c = Math.Min(Math.Max(_col, _cols.Fixed), _cols.Count - 1)
                If (ModifierKeys And Keys.Shift) <> 0 Then
                    how = 2
                ElseIf (ModifierKeys And Keys.Control) <> 0 AndAlso _selMode = SelectionModeEnum.ListBox Then
                    how = 1
                End If
            End If
            MoveTo(h.Row, c, how, True)
        End If
        MyBase.OnMouseDown(e)
    End Sub
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        If _drag = 1 Then
            _cols.L(_dragIdx).Width = Math.Max(0, _dragSize + e.X - _dragFrom)
        ElseIf _drag = 2 Then
            _rows.L(_dragIdx).Height = Math.Max(1, _dragSize + e.Y - _dragFrom)
        Else
            Dim t = ResizeTarget(e.X, e.Y)(0)
            If t <> 0 Then
                Cursor = If(t = 1, Cursors.VSplit, Cursors.HSplit) : _curSet = True
            ElseIf _curSet Then
                ResetCursor() : _curSet = False
            End If
        End If
        MyBase.OnMouseMove(e)
    End Sub
    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        If _drag <> 0 Then
            Dim d = _drag, a = If(_drag = 1, New RowColEventArgs(-1, _dragIdx), New RowColEventArgs(_dragIdx, -1))
            _drag = 0
            If d = 1 Then RaiseEvent AfterResizeColumn(Me, a) Else RaiseEvent AfterResizeRow(Me, a)
        ElseIf e.Button = MouseButtons.Left AndAlso _down IsNot Nothing AndAlso _down.Row >= 0 AndAlso _down.Row < _rows.Fixed Then
            Dim h = HitTest(e.X, e.Y)
            If h.Row = _down.Row AndAlso h.Column = _down.Column AndAlso h.Column >= 0 Then HeaderSort(h.Column)
        End If
        _down = Nothing
        MyBase.OnMouseUp(e)
    End Sub

    ' ---- keys ----
    Protected Overrides Function IsInputKey(k As Keys) As Boolean
        Select Case k And Keys.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End, Keys.Enter
                Return True
            Case Keys.Tab
                Return KeyActionTab <> KeyActionEnum.None
        End Select
        Return MyBase.IsInputKey(k)
    End Function
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.Handled Then Return
        Dim r = _row, c = _col, page = Math.Max(1, RowStrip(ViewRect().Height).Count - _rows.Fixed - 1)
        Select Case e.KeyCode
            Case Keys.Up : r = NextRow(r, -1)
            Case Keys.Down : r = NextRow(r, 1)
            Case Keys.PageUp : r = NextRow(r, -page)
            Case Keys.PageDown : r = NextRow(r, page)
            Case Keys.Home : r = NextRow(-1, 1)
            Case Keys.End : r = NextRow(Integer.MaxValue, -1)
            Case Keys.Left : c = NextCol(c, -1)
            Case Keys.Right : c = NextCol(c, 1)
            Case Keys.Enter
                ' Enter moves only for MoveDown here, so MoveAcrossOut on Enter does nothing,
                ' unlike C1FlexGrid, where it moves to the next cell.
                If KeyActionEnter <> KeyActionEnum.MoveDown Then Return
                r = NextRow(r, 1)
            Case Keys.Tab
                ' Any setting but None moves across here, so MoveDown on Tab still goes to the
                ' next column, unlike C1FlexGrid, where it moves down.
                If KeyActionTab = KeyActionEnum.None Then Return
                Dim d = If(e.Shift, -1, 1)
                c = NextCol(c, d)
                If c = _col Then
                    r = NextRow(r, d)
                    If r = _row Then
                        If Parent IsNot Nothing Then Parent.SelectNextControl(Me, Not e.Shift, True, True, True)
                        e.Handled = True
                        Return
                    End If
                    c = If(e.Shift, NextCol(_cols.Count, -1), NextCol(_cols.Fixed - 1, 1))
                End If
            Case Else : Return
        End Select
        e.Handled = True
        If r >= 0 Then MoveTo(r, c, If(e.Shift AndAlso e.KeyCode <> Keys.Tab AndAlso _selMode <> SelectionModeEnum.Cell, 2, 0), True)
    End Sub
    ' The row d shown rows away from r (clamped to the first and last).
    Friend Function NextRow(r As Integer, d As Integer) As Integer
        EnsureLayout()
        If _vis.Count = 0 Then Return r
        Dim p = _vis.BinarySearch(r)
        If p < 0 Then p = If(d > 0, (Not p) - 1, Not p)
        Return _vis(Math.Max(0, Math.Min(_vis.Count - 1, p + d)))
    End Function
    Private Function NextCol(c As Integer, d As Integer) As Integer
        Dim k = c + d
        While k >= _cols.Fixed AndAlso k < _cols.Count
            If _cols.L(k).WidthDisplay > 0 Then Return k
            k += d
        End While
        Return c
    End Function
End Class
