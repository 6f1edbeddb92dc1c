' Small stand-in for the C1FlexGrid grid, written for this project from its callers: printing and saving the grid.
Public Class GridPrinter
    Private ReadOnly _g As C1FlexGrid
    Private _doc As Printing.PrintDocument, _dlg As PrintPreviewDialog
    Private _pages As List(Of List(Of Integer)), _page As Integer
    Friend JobFlags As PrintGridFlags?

    Friend Sub New(g As C1FlexGrid)
        _g = g
    End Sub
    Public Property PrintGridFlags As PrintGridFlags
    Public Property Header As String
    Public Property Footer As String
    Public Property HeaderFont As Font
    Public Property FooterFont As Font
    ' The document that prints the grid; it can also be shown in any preview dialog.
    Public ReadOnly Property PrintDocument As Printing.PrintDocument
        Get
            If _doc Is Nothing Then
                _doc = New Printing.PrintDocument
                AddHandler _doc.BeginPrint, Sub() _pages = Nothing
                AddHandler _doc.PrintPage, AddressOf PrintPage
            End If
            Return _doc
        End Get
    End Property
    Public ReadOnly Property PrintPreviewDialog As PrintPreviewDialog
        Get
            If _dlg Is Nothing Then _dlg = New PrintPreviewDialog With {.Document = PrintDocument}
            Return _dlg
        End Get
    End Property

    ' One page: the header, the fixed rows and this page's rows (shrunk to the page width unless ActualSize),
    ' and the footer with @PageNum@ and @PageCount@ filled in.
    Private Sub PrintPage(sender As Object, e As Printing.PrintPageEventArgs)
        Dim flags = If(JobFlags, PrintGridFlags), m = e.MarginBounds, g = e.Graphics
        Dim hf = If(HeaderFont, _g.Font), ff = If(FooterFont, _g.Font)
        Dim hh = If(String.IsNullOrEmpty(Header), 0, CInt(hf.GetHeight(g)) + 8), fh = If(String.IsNullOrEmpty(Footer), 0, CInt(ff.GetHeight(g)) + 8)
        Dim cols = _g.ColStrip(0, False), tw = cols.Sum(Function(c) c(2))
        Dim scale = If((flags And PrintGridFlags.ActualSize) = 0 AndAlso tw > m.Width, m.Width / tw, 1.0)
        Dim fixedRows = Enumerable.Range(0, Math.Min(_g.Rows.Fixed, _g.Rows.Count)).ToList()
        If _pages Is Nothing Then
            _pages = New List(Of List(Of Integer)) : _page = 0
            Dim avail = (m.Height - hh - fh) / scale - fixedRows.Sum(Function(r) _g.Rows(r).HeightDisplay)
            Dim cur As New List(Of Integer), used = 0
            For r = _g.Rows.Fixed To _g.Rows.Count - 1
                If Not _g.Rows(r).Visible Then Continue For
                Dim h = _g.Rows(r).HeightDisplay
                If cur.Count > 0 AndAlso used + h > avail Then
                    _pages.Add(cur) : cur = New List(Of Integer) : used = 0
                End If
                cur.Add(r) : used += h
            Next
            _pages.Add(cur)
        End If
        Using sf As New StringFormat With {.Alignment = StringAlignment.Center}
            If hh > 0 Then g.DrawString(Header, hf, Brushes.Black, New RectangleF(m.Left, m.Top, m.Width, hh), sf)
            If fh > 0 Then g.DrawString(Footer.Replace("@PageNum@", CStr(_page + 1)).Replace("@PageCount@", CStr(_pages.Count)), ff, Brushes.Black,
                                        New RectangleF(m.Left, m.Bottom - fh + 4, m.Width, fh), sf)
        End Using
        Dim rows As New List(Of Integer()), y = 0
        For Each r In fixedRows.Concat(_pages(_page))
            rows.Add({r, y, _g.Rows(r).HeightDisplay, rows.Count})
            y += _g.Rows(r).HeightDisplay
        Next
        g.TranslateTransform(m.Left, m.Top + hh)
        g.ScaleTransform(CSng(scale), CSng(scale))
        _g.PaintCells(g, rows, cols, (flags And PrintGridFlags.ShowHighlight) <> 0)
        g.ResetTransform()
        _page += 1
        e.HasMorePages = _page < _pages.Count
        If Not e.HasMorePages Then _pages = Nothing
    End Sub
End Class

Partial Public Class C1FlexGrid
    Private _printer As GridPrinter
    Public ReadOnly Property PrintParameters As GridPrinter
        Get
            If _printer Is Nothing Then _printer = New GridPrinter(Me)
            Return _printer
        End Get
    End Property
    ' Prints the grid, through the preview dialog when the flags ask for it.
    Public Function PrintGrid(docName As String, flags As PrintGridFlags) As Boolean
        Dim p = PrintParameters
        p.JobFlags = flags
        Try
            p.PrintDocument.DocumentName = docName
            If (flags And PrintGridFlags.ShowPreviewDialog) <> 0 Then
                p.PrintPreviewDialog.Document = p.PrintDocument
                p.PrintPreviewDialog.ShowDialog(Me)
            Else
                p.PrintDocument.Print()
            End If
        Finally
            p.JobFlags = Nothing
        End Try
        Return True
    End Function
    ' Writes the cells' text as comma-separated values, or as an Excel XML workbook (hidden rows and columns stay hidden there).
    Public Sub SaveGrid(fileName As String, format As FileFormatEnum, flags As FileFlags)
        EnsureLayout()
        Dim visOnly = (flags And FileFlags.VisibleOnly) <> 0, fixedToo = (flags And FileFlags.IncludeFixedCells) <> 0
        Dim rows = Enumerable.Range(0, _rows.Count).Where(Function(r) (fixedToo OrElse r >= _rows.Fixed) AndAlso Not (visOnly AndAlso _rows.L(r).Hidden)).ToList()
        Dim cols = Enumerable.Range(0, _cols.Count).Where(Function(c) (fixedToo OrElse c >= _cols.Fixed) AndAlso Not (visOnly AndAlso Not _cols.L(c).Visible)).ToList()
        Using w As New IO.StreamWriter(fileName, False, System.Text.Encoding.UTF8)
            If format = FileFormatEnum.TextComma Then
                For Each r In rows
                    w.WriteLine(String.Join(",", cols.Select(Function(c) Csv(CellText(r, c)))))
                Next
                Return
            End If
            ' Excel output here is an XML spreadsheet written as text; C1FlexGrid saves a binary
            ' Excel workbook instead.
            w.WriteLine("<?xml version=""1.0""?><?mso-application progid=""Excel.Sheet""?>")
            w.WriteLine("<Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet""><Worksheet ss:Name=""Sheet1""><Table>")
            For Each c In cols
                w.WriteLine("<Column ss:Width=""{0}""{1}/>", _cols.L(c).WidthDisplay * 3 \ 4, If(_cols.L(c).Visible, "", " ss:Hidden=""1"""))
            Next
            For Each r In rows
                w.Write(If(_rows.L(r).Hidden, "<Row ss:Hidden=""1"">", "<Row>"))
                For Each c In cols
                    Dim v = GetData(r, c), num = v IsNot Nothing AndAlso r >= _rows.Fixed AndAlso RowComparer.IsNum(v)
                    w.Write("<Cell><Data ss:Type=""{0}"">{1}</Data></Cell>", If(num, "Number", "String"),
                            Security.SecurityElement.Escape(If(num, System.Convert.ToString(v, Globalization.CultureInfo.InvariantCulture), CellText(r, c))))
                Next
                w.WriteLine("</Row>")
            Next
            w.WriteLine("</Table></Worksheet></Workbook>")
        End Using
    End Sub
    Private Shared Function Csv(s As String) As String
        If s.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return s
        Return """" & s.Replace("""", """""") & """"
    End Function
End Class
