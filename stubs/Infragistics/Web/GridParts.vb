' Small stand-in for the parts of Infragistics.WebUI.UltraWebGrid (columns, bands, layout, styles, pager, event args, enums), written for this project from its callers in 001.
Namespace Infragistics.WebUI.UltraWebGrid

    Public Enum AddNewRowView
        NotSet
    End Enum

    Public Enum AddNewRowVisible
        No
    End Enum

    Public Enum AllowAddNew
        No
    End Enum

    Public Enum AllowColumnMoving
        None
    End Enum

    Public Enum AllowDelete
        NotSet
        Yes
    End Enum

    Public Enum AllowSizing
        Free
    End Enum

    Public Enum AllowSorting
        NotSet
        Yes
    End Enum

    Public Enum BrowserLevel
        Xml
    End Enum

    Public Enum CellClickAction
        RowSelect
    End Enum

    Public Enum HeaderClickAction
        NotSet
    End Enum

    Public Enum LoadOnDemand
        Xml
    End Enum

    Public Enum PagerStyleMode
        CustomLabels
    End Enum

    Public Enum ScrollBar
        NotSet
    End Enum

    Public Enum ScrollBarView
        [Default]
    End Enum

    Public Enum SelectType
        NotSet
        None
        [Single]
        Extended
    End Enum

    Public Enum SortIndicator
        None
        Ascending
        Descending
        Disabled
    End Enum

    Public Enum StationaryMargins
        HeaderAndFooter
    End Enum

    Public Enum TextOverflow
        NotSet
        Ellipsis
    End Enum

    Public Class UltraGridEventArgs : Inherits EventArgs : End Class

    Public Class PageEventArgs
        Inherits EventArgs
        Public Sub New(newPageIndex As Integer)
            Me.NewPageIndex = newPageIndex
        End Sub
        Public ReadOnly Property NewPageIndex As Integer
    End Class

    Public Class SortColumnEventArgs
        Inherits CancelEventArgs
        Public Sub New(columnNo As Integer)
            Me.ColumnNo = columnNo
        End Sub
        Public ReadOnly Property ColumnNo As Integer
    End Class

    ''' <summary>Data: the new width (Unit) for ColumnSizeChange, the old index (Integer) for ColumnMove.</summary>
    Public Class ColumnEventArgs
        Inherits CancelEventArgs
        Public Sub New(column As UltraGridColumn, data As Object)
            Me.Column = column
            Me.Data = data
        End Sub
        Public ReadOnly Property Column As UltraGridColumn
        Public ReadOnly Property Data As Object
    End Class

    ''' <summary>
    ''' Only the left, top and bottom colours and the left and top widths exist here, and CssText
    ''' writes just these. The real class also covers the remaining sides.
    ''' </summary>
    Public Class BorderDetails
        Public Property ColorLeft As Color
        Public Property ColorTop As Color
        Public Property ColorBottom As Color
        Public Property WidthLeft As Unit
        Public Property WidthTop As Unit
    End Class

    ''' <summary>
    ''' Only the left padding exists here and reaches CssText. The real class also has the other
    ''' three sides.
    ''' </summary>
    Public Class PaddingDetails
        Public Property Left As Unit
    End Class

    ''' <summary>A web Style plus the grid's extras; CssText gives the inline CSS.</summary>
    Public Class UltraGridStyle
        Inherits Style
        Public Property HorizontalAlign As HorizontalAlign
        Public Property Cursor As Infragistics.WebUI.Shared.Cursors
        Public Property TextOverflow As TextOverflow
        Public ReadOnly Property BorderDetails As New BorderDetails
        Public ReadOnly Property Padding As New PaddingDetails

        Friend Function CssText() As String
            Dim p As New List(Of String) From {GetStyleAttributes(Nothing).Value}
            If HorizontalAlign <> HorizontalAlign.NotSet Then p.Add("text-align:" & HorizontalAlign.ToString.ToLowerInvariant)
            If Cursor = Infragistics.WebUI.Shared.Cursors.Hand Then p.Add("cursor:pointer")
            If TextOverflow = TextOverflow.Ellipsis Then p.Add("text-overflow:ellipsis;overflow:hidden;white-space:nowrap")
            With BorderDetails
                AddColor(p, "border-left-color", .ColorLeft)
                AddColor(p, "border-top-color", .ColorTop)
                AddColor(p, "border-bottom-color", .ColorBottom)
                AddUnit(p, "border-left-width", .WidthLeft)
                AddUnit(p, "border-top-width", .WidthTop)
            End With
            AddUnit(p, "padding-left", Padding.Left)
            Return String.Join(";", p.Where(Function(s) Not String.IsNullOrEmpty(s)).Select(Function(s) s.Trim.TrimEnd(";"c)))
        End Function

        Private Shared Sub AddColor(p As List(Of String), name As String, c As Color)
            If Not c.IsEmpty Then p.Add(name & ":" & ColorTranslator.ToHtml(c))
        End Sub

        Private Shared Sub AddUnit(p As List(Of String), name As String, u As Unit)
            If Not u.IsEmpty Then p.Add(name & ":" & u.ToString(CultureInfo.InvariantCulture))
        End Sub
    End Class

    Public Class Header
        Public Property Caption As String
        Public Property Title As String
    End Class

    Public Class UltraGridColumn
        Friend Owner As ColumnsCollection
        Public Property Key As String
        Public Property BaseColumnName As String
        Public Property DataType As String
        Public Property Hidden As Boolean
        Public Property Width As Unit
        Public Property SortIndicator As SortIndicator
        Public ReadOnly Property Header As New Header
        Public ReadOnly Property CellStyle As New UltraGridStyle

        ''' <summary>Position in the grid's Columns (hidden columns count), -1 once removed.</summary>
        Public ReadOnly Property Index As Integer
            Get
                Return If(Owner Is Nothing, -1, Owner.IndexOf(Me))
            End Get
        End Property
    End Class

    Public Class ColumnsCollection
        Inherits Collection(Of UltraGridColumn)

        ''' <summary>Index of the column with this Key (case-insensitive), -1 if none.</summary>
        Public Overloads Function IndexOf(key As String) As Integer
            For i = 0 To Count - 1
                If String.Equals(Me(i).Key, key, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Function FromKey(key As String) As UltraGridColumn
            Dim i = IndexOf(key)
            Return If(i < 0, Nothing, Me(i))
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As UltraGridColumn)
            MyBase.InsertItem(index, item)
            item.Owner = Me
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Owner = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each c In Me
                c.Owner = Nothing
            Next
            MyBase.ClearItems()
        End Sub
    End Class

    Public Class AddNewRowStyle
        Public Property View As AddNewRowView
        Public Property Visible As AddNewRowVisible
    End Class

    Public Class UltraGridBand
        ''' <summary>Column whose value each row carries in its data-key attribute.</summary>
        Public Property DataKeyField As String
        Public Property SelectTypeRow As SelectType
        Public ReadOnly Property SelectedRowStyle As New UltraGridStyle
        Public ReadOnly Property AddNewRow As New AddNewRowStyle
    End Class

    Public Class BandsCollection
        Inherits Collection(Of UltraGridBand)
    End Class

    ''' <summary>Custom paging only: the caller binds one page and sets PageCount and CurrentPageIndex (1-based) itself.</summary>
    Public Class GridPager
        Public Property PageSize As Integer
        Public Property CurrentPageIndex As Integer
        Public Property PageCount As Integer
        Public Property AllowCustomPaging As Boolean
        Public Property AllowPaging As Boolean
        Public Property StyleMode As PagerStyleMode
    End Class

    ''' <summary>Names of page JavaScript functions; see the top of UltraWebGrid.vb for how they are called.</summary>
    Public Class ClientSideEvents
        Public Property DblClickHandler As String
        Public Property KeyDownHandler As String
    End Class

    Public Class UltraGridLayout
        Public ReadOnly Property Pager As New GridPager
        Public ReadOnly Property ClientSideEvents As New ClientSideEvents
        Public ReadOnly Property FrameStyle As New UltraGridStyle
        Public ReadOnly Property HeaderStyleDefault As New UltraGridStyle
        Public ReadOnly Property RowStyleDefault As New UltraGridStyle
        Public ReadOnly Property RowAlternateStyleDefault As New UltraGridStyle
        Public ReadOnly Property SelectedRowStyleDefault As New UltraGridStyle
        Public ReadOnly Property FooterStyleDefault As New UltraGridStyle
        Public ReadOnly Property EditCellStyleDefault As New UltraGridStyle
        Public Property RowHeightDefault As Unit
        Public Property AllowSortingDefault As AllowSorting
        Public Property SelectTypeRowDefault As SelectType
        ' Kept only: the stand-in has no editing, adding, client column moving or sizing of its own.
        Public Property SelectTypeColDefault As SelectType
        Public Property SelectTypeCellDefault As SelectType
        Public Property AllowDeleteDefault As AllowDelete
        Public Property AllowAddNewDefault As AllowAddNew
        Public Property AllowColSizingDefault As AllowSizing
        Public Property RowSizingDefault As AllowSizing
        Public Property AllowColumnMovingDefault As AllowColumnMoving
        Public Property CellClickActionDefault As CellClickAction
        Public Property HeaderClickActionDefault As HeaderClickAction
        Public Property StationaryMargins As StationaryMargins
        Public Property ScrollBar As ScrollBar
        Public Property ScrollBarView As ScrollBarView
        Public Property LoadOnDemand As LoadOnDemand
        Public Property EnableInternalRowsManagement As Boolean
    End Class

End Namespace
