' Small stand-in for the C1FlexGrid grid, written for this project from its callers: rows, columns, nodes, ranges.
' The styles that a row or a column gives its cells.
Public MustInherit Class RowColStyles
    Friend G As C1FlexGrid
    Protected _style As CellStyle, _styleFixed As CellStyle

    Public Property Style As CellStyle
        Get
            Return _style
        End Get
        Set(v As CellStyle)
            _style = v : G.Repaint()
        End Set
    End Property
    Public ReadOnly Property StyleNew As CellStyle
        Get
            If _style Is Nothing Then _style = New CellStyle(G, "", G.Styles.Normal)
            Return _style
        End Get
    End Property
    Friend ReadOnly Property StyleFixed As CellStyle
        Get
            Return _styleFixed
        End Get
    End Property
    Public ReadOnly Property StyleFixedNew As CellStyle
        Get
            If _styleFixed Is Nothing Then _styleFixed = New CellStyle(G, "", G.Styles.Fixed)
            Return _styleFixed
        End Get
    End Property
End Class

Public Class Row
    Inherits RowColStyles
    Friend Idx As Integer = -1
    Friend D As New Dictionary(Of Column, Object)
    Friend Img As Dictionary(Of Column, Image)
    Friend CellSt As Dictionary(Of Column, CellStyle)
    Friend Lvl As Integer, Node_ As Boolean, Expand As Boolean = True, IsSubtotal As Boolean, Sel As Boolean
    Friend Hidden As Boolean ' set by the layout pass when a collapsed node hides the row
    Private _h As Integer = -1, _node As Node

    Friend Sub New(g As C1FlexGrid)
        Me.G = g
    End Sub
    Default Public Property Item(col As Integer) As Object
        Get
            Return G.GetData(Index, col)
        End Get
        Set(v As Object)
            G.SetData(Index, col, v, True)
        End Set
    End Property
    Default Public Property Item(colName As String) As Object
        Get
            Return G.GetData(Index, colName)
        End Get
        Set(v As Object)
            G.SetData(Index, colName, v, True)
        End Set
    End Property
    ' Position in the grid; -1 once the row has been removed.
    Public ReadOnly Property Index As Integer
        Get
            Return Idx
        End Get
    End Property
    Public ReadOnly Property Grid As C1FlexGrid
        Get
            Return G
        End Get
    End Property
    Public Property IsNode As Boolean
        Get
            Return Node_
        End Get
        Set(v As Boolean)
            Node_ = v : G.Changed()
        End Set
    End Property
    Public ReadOnly Property Node As Node
        Get
            If _node Is Nothing Then _node = New Node(Me)
            Return _node
        End Get
    End Property
    Public Property Height As Integer
        Get
            Return _h
        End Get
        Set(v As Integer)
            _h = v : G.Changed()
        End Set
    End Property
    Public Property HeightDisplay As Integer
        Get
            Return If(_h < 0, G.Rows.DefaultSize, _h)
        End Get
        Set(v As Integer)
            Height = v
        End Set
    End Property
    Public Property AllowMerging As Boolean
    Public Property AllowResizing As Boolean = True
    Public Property UserData As Object
    ' False when a collapsed node above hides the row.
    Public ReadOnly Property Visible As Boolean
        Get
            G.EnsureLayout()
            Return Idx >= 0 AndAlso Not Hidden
        End Get
    End Property
    Public ReadOnly Property Selected As Boolean
        Get
            Return Sel
        End Get
    End Property
End Class

Public Class Column
    Inherits RowColStyles
    Friend Idx As Integer = -1
    Private _w As Integer = -1, _vis As Boolean = True
    Private _caption As String

    Friend Sub New(g As C1FlexGrid)
        Me.G = g
    End Sub
    Public Property Name As String
    Public Property DataType As Type
    Public Property Format As String
    Public Property ComboList As String
    Public Property UserData As Object
    Public Property AllowSorting As Boolean = True
    Public Property AllowResizing As Boolean = True
    Public Property AllowEditing As Boolean = True
    Public Property AllowMerging As Boolean
    ''' <summary>
    ''' Always True and read-only in this stub, unlike C1FlexGrid, where Column.AllowDragging can be
    ''' set.
    ''' </summary>
    Public ReadOnly Property AllowDragging As Boolean = True
    Public Property ImageAndText As Boolean = True
    Public Property ImageAlign As ImageAlignEnum
    Public Property ImageAlignFixed As ImageAlignEnum
    Friend HasAlign As Boolean, Align As TextAlignEnum
    Public Property TextAlign As TextAlignEnum
        Get
            Return Align
        End Get
        Set(v As TextAlignEnum)
            Align = v : HasAlign = True : G.Repaint()
        End Set
    End Property
    ' The text of the first fixed row.
    Public Property Caption As String
        Get
            If G.Rows.Count > 0 AndAlso Idx >= 0 Then Return CStr(G.GetData(0, Idx))
            Return _caption
        End Get
        Set(v As String)
            _caption = v
            If G.Rows.Count > 0 AndAlso Idx >= 0 Then G.SetData(0, Idx, v, False)
        End Set
    End Property
    Public ReadOnly Property Index As Integer
        Get
            Return Idx
        End Get
    End Property
    Public ReadOnly Property SafeIndex As Integer
        Get
            Return Idx
        End Get
    End Property
    Public Property Width As Integer
        Get
            Return _w
        End Get
        Set(v As Integer)
            _w = v : G.Changed()
        End Set
    End Property
    Friend ReadOnly Property WidthDisplay As Integer
        Get
            Return If(Not _vis, 0, If(_w < 0, G.Cols.DefaultSize, _w))
        End Get
    End Property
    Public Property Visible As Boolean
        Get
            Return _vis
        End Get
        Set(v As Boolean)
            _vis = v : G.Changed()
        End Set
    End Property
    Public ReadOnly Property Left As Integer
        Get
            Dim x = 0
            For i = 0 To Idx - 1
                x += G.Cols(i).WidthDisplay
            Next
            Return x
        End Get
    End Property
    ' A copy of the style the column's cells are drawn with; changing it changes nothing.
    Public ReadOnly Property StyleDisplay As CellStyle
        Get
            Dim s = CellStyle.Merge("", _style, G.Styles.Normal)
            If HasAlign AndAlso (_style Is Nothing OrElse Not _style.V.ContainsKey("TextAlign")) Then s.V("TextAlign") = Align
            Return s
        End Get
    End Property
End Class

Public Class RowCollection
    Implements IEnumerable
    Private G As C1FlexGrid
    Friend L As New List(Of Row)
    Private _def As Integer = 17

    Friend Sub New(g As C1FlexGrid, Optional rows As IEnumerable(Of Row) = Nothing)
        Me.G = g
        If rows IsNot Nothing Then L.AddRange(rows)
    End Sub
    Default Public ReadOnly Property Item(i As Integer) As Row
        Get
            Return L(i)
        End Get
    End Property
    Public Property Count As Integer
        Get
            Return L.Count
        End Get
        Set(v As Integer)
            If v < L.Count Then RemoveRange(v, L.Count - v)
            While L.Count < v
                Add()
            End While
        End Set
    End Property
    Public ReadOnly Property Fixed As Integer
        Get
            ' Always 1 in this stub and cannot be set, unlike C1FlexGrid, where Rows.Fixed is a
            ' settable count of fixed rows.
            Return 1
        End Get
    End Property
    Public Property DefaultSize As Integer
        Get
            Return _def
        End Get
        Set(v As Integer)
            _def = v : G.Changed()
        End Set
    End Property
    Public Property MinSize As Integer
    ' The rows whose Selected flag is set, in grid order.
    Public ReadOnly Property Selected As RowCollection
        Get
            Return New RowCollection(G, L.Where(Function(r) r.Sel))
        End Get
    End Property
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return L.ToArray().GetEnumerator()
    End Function

    Public Function Add() As Row
        Return Insert(L.Count)
    End Function
    Friend Function Insert(i As Integer) As Row
        Dim r As New Row(G)
        L.Insert(i, r)
        Renumber(i)
        Return r
    End Function
    Public Function InsertNode(i As Integer, level As Integer) As Node
        Dim r = Insert(i)
        r.Node_ = True : r.Lvl = level
        Return r.Node
    End Function
    Public Sub RemoveRange(i As Integer, n As Integer)
        If n <= 0 Then Return
        G.EndEdit(False)
        For k = i To i + n - 1
            L(k).Idx = -1 : L(k).Sel = False
        Next
        L.RemoveRange(i, n)
        Renumber(i)
        G.ClampCursor()
    End Sub
    Public Sub Remove(i As Integer)
        RemoveRange(i, 1)
    End Sub
    Public Sub Remove(r As Row)
        If r.Idx >= 0 AndAlso r.G Is G Then RemoveRange(r.Idx, 1)
    End Sub
    Friend Sub Renumber(from As Integer)
        For k = from To L.Count - 1
            L(k).Idx = k
        Next
        G.Changed()
    End Sub
End Class

Public Class ColumnCollection
    Implements IEnumerable
    Private G As C1FlexGrid
    Friend L As New List(Of Column)
    Private _fixed As Integer = 1

    Friend Sub New(g As C1FlexGrid)
        Me.G = g
    End Sub
    Default Public ReadOnly Property Item(i As Integer) As Column
        Get
            Return L(i)
        End Get
    End Property
    ' Nothing when no column has that name.
    Default Public ReadOnly Property Item(name As String) As Column
        Get
            Dim i = IndexOf(name)
            Return If(i < 0, Nothing, L(i))
        End Get
    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return L.Count
        End Get
    End Property
    Public Property Fixed As Integer
        Get
            Return _fixed
        End Get
        Set(v As Integer)
            _fixed = v
            While L.Count < v
                Add()
            End While
            G.Changed()
        End Set
    End Property
    ''' <summary>
    ''' Read-only here, unlike C1FlexGrid, where Cols.DefaultSize can be set to change the width of
    ''' columns that have no width of their own.
    ''' </summary>
    Public ReadOnly Property DefaultSize As Integer = 75
    Public Function Contains(name As String) As Boolean
        Return IndexOf(name) >= 0
    End Function
    Public Function IndexOf(name As String) As Integer
        Return L.FindIndex(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return L.ToArray().GetEnumerator()
    End Function
    Public Function Add() As Column
        Return Insert(L.Count)
    End Function
    Public Function Insert(i As Integer) As Column
        Dim c As New Column(G)
        L.Insert(i, c)
        Renumber(i)
        Return c
    End Function
    Public Sub RemoveRange(i As Integer, n As Integer)
        If n <= 0 Then Return
        G.EndEdit(False)
        Dim gone = L.GetRange(i, n)
        For Each r As Row In G.Rows.L
            For Each c In gone
                r.D.Remove(c)
                If r.Img IsNot Nothing Then r.Img.Remove(c)
                If r.CellSt IsNot Nothing Then r.CellSt.Remove(c)
            Next
        Next
        For Each c In gone
            c.Idx = -1
        Next
        L.RemoveRange(i, n)
        Renumber(i)
    End Sub
    Private Sub Renumber(from As Integer)
        For k = from To L.Count - 1
            L(k).Idx = k
        Next
        G.Changed()
    End Sub
End Class

' The outline view of a row: a node's level, its parent and whether its children show.
Public Class Node
    Private _r As Row
    Friend Sub New(r As Row)
        _r = r
    End Sub
    Public ReadOnly Property Row As Row
        Get
            Return _r
        End Get
    End Property
    Public Property Level As Integer
        Get
            Return _r.Lvl
        End Get
        Set(v As Integer)
            _r.Lvl = v : _r.G.Changed()
        End Set
    End Property
    ' Setting it raises BeforeCollapse, which may refuse the change.
    Public Property Expanded As Boolean
        Get
            Return _r.Expand
        End Get
        Set(v As Boolean)
            If v = _r.Expand Then Return
            Dim e As New RowColEventArgs(_r.Idx, -1)
            _r.G.OnBeforeCollapse(e)
            If e.Cancel Then Return
            _r.Expand = v : _r.G.Changed()
        End Set
    End Property
    ' Number of direct child nodes.
    Public ReadOnly Property Children As Integer
        Get
            Dim n = 0, low = Integer.MaxValue, rows = _r.G.Rows.L
            For k = _r.Idx + 1 To rows.Count - 1
                If Not rows(k).Node_ Then Continue For
                If rows(k).Lvl <= _r.Lvl Then Exit For
                If rows(k).Lvl <= low Then n += 1 : low = rows(k).Lvl
            Next
            Return n
        End Get
    End Property
    Public Function GetNode(t As NodeTypeEnum) As Node
        Dim rows = _r.G.Rows.L, lv = If(_r.Node_, _r.Lvl, Integer.MaxValue), found As Row = Nothing
        For k = _r.Idx - 1 To _r.G.Rows.Fixed Step -1
            If rows(k).Node_ AndAlso rows(k).Lvl < lv Then
                found = rows(k) : lv = found.Lvl
                If t = NodeTypeEnum.Parent Then Exit For
            End If
        Next
        If found Is Nothing AndAlso t = NodeTypeEnum.Root AndAlso _r.Node_ Then Return Me
        Return If(found Is Nothing, Nothing, found.Node)
    End Function
End Class

Public Class GridTree
    Private _g As C1FlexGrid
    Friend Sub New(g As C1FlexGrid)
        _g = g
    End Sub
    ' The column that shows the outline glyphs; -1 for none.
    Public Property Column As Integer = -1
    ' Sorts the nodes of one level by col1 (then col2); each node keeps the rows under it.
    Public Sub Sort(level As Integer, order As SortFlags, col1 As Integer, col2 As Integer)
        _g.SortNodes(level, order, col1, col2)
    End Sub
End Class

Public Structure CellRange
    Public r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer
    Friend G As C1FlexGrid
    Friend Sub New(g As C1FlexGrid, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
        Me.G = g : Me.r1 = r1 : Me.c1 = c1 : Me.r2 = r2 : Me.c2 = c2
    End Sub
    ' The style of the range's first cell (made if there is none), given to every cell of the range.
    Public ReadOnly Property StyleNew As CellStyle
        Get
            Dim s As CellStyle = Nothing
            Dim first = G.Rows(r1)
            If first.CellSt Is Nothing Then first.CellSt = New Dictionary(Of Column, CellStyle)
            If Not first.CellSt.TryGetValue(G.Cols(c1), s) Then s = New CellStyle(G, "", G.Styles.Normal)
            For r = Math.Min(r1, r2) To Math.Max(r1, r2)
                For c = Math.Min(c1, c2) To Math.Max(c1, c2)
                    Dim row = G.Rows(r)
                    If row.CellSt Is Nothing Then row.CellSt = New Dictionary(Of Column, CellStyle)
                    row.CellSt(G.Cols(c)) = s
                Next
            Next
            Return s
        End Get
    End Property
End Structure

Public Class HitTestInfo
    Friend Sub New(r As Integer, c As Integer)
        Row = r : Column = c
    End Sub
    ' Row under the point, -1 outside any row.
    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Column As Integer
End Class

Public Class RowColEventArgs
    Inherits ComponentModel.CancelEventArgs
    Public Sub New(row As Integer, col As Integer)
        Me.Row = row : Me.Col = col
    End Sub
    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Col As Integer
End Class

Public Class RangeEventArgs
    Inherits ComponentModel.CancelEventArgs
    Friend Sub New(oldRange As CellRange, newRange As CellRange)
        Me.OldRange = oldRange : Me.NewRange = newRange
    End Sub
    Public ReadOnly Property OldRange As CellRange
    Public ReadOnly Property NewRange As CellRange
End Class

Public Class SortColEventArgs
    Inherits ComponentModel.CancelEventArgs
    Friend Sub New(col As Integer, order As SortFlags)
        Me.Col = col : Me.Order = order
    End Sub
    Public ReadOnly Property Col As Integer
    Public ReadOnly Property Order As SortFlags
    ' True when the handler sorted the rows itself, so the grid does not.
    Public Property Handled As Boolean
End Class
