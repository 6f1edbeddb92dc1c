' Small stand-in for the Infragistics UltraWebGrid web control, written for this project from its callers in 001: renders the bound rows as an HTML table and raises its server events from postbacks.
'
' Rendered HTML (ID = the grid's ClientID, UID = its UniqueID):
'   <div id="ID" data-uniqueid="UID" [tabindex="0" onkeydown="KeyDownHandler('ID', event)"] ...>
'     <style>#ID tr.sel td{...}</style>         selected-row look (SelectedRowStyleDefault, then Bands(0).SelectedRowStyle)
'     <table id="ID_t" data-key-field="ID" data-select="Single|Extended|None|NotSet" onclick=... ondblclick=...>
'       <thead><tr><th data-col="ColumnKey" title="...">Caption [sort link] [&#9650; or &#9660;]</th>...</tr></thead>
'       <tbody><tr data-key="row's DataKeyField value"><td>...</td>...</tr>...</tbody>
' Hidden columns are left out. A click on a row marks it selected by the class "sel" on its <tr> (with Ctrl it toggles,
' when the select type is Extended); the client script finds the selected rows as "#ID tr.sel" and their keys in data-key.
' A double click on a row calls DblClickHandler('ID', rowKey, event).
'
' Postback grammar: the client posts __doPostBack(UID, argument) with one of
'   sort:Key          -> SortColumn(e.ColumnNo = index of the column with that Key)
'   size:Key:Pixels   -> ColumnSizeChange(e.Column, e.Data = Unit.Pixel(Pixels)); the width is kept unless e.Cancel
'   move:Key:NewIndex -> the column moves to NewIndex in Columns (hidden columns count), then
'                        ColumnMove(e.Column, e.Data = old index); e.Cancel moves it back
' Key is the column's Key (case-insensitive; it may contain ':'); numbers are plain integers. Anything else is ignored.
' No page links are drawn: the pager's style is CustomLabels and the caller draws its own pager. The header sort links
' are rendered with this grammar. On every postback the grid raises InitializeDataSource in its Load.
Namespace Infragistics.WebUI.UltraWebGrid

    Public Class UltraWebGrid
        Inherits WebControl
        Implements IPostBackEventHandler

        Private m_rows As DataTable

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public ReadOnly Property DisplayLayout As New UltraGridLayout
        Public ReadOnly Property Columns As New ColumnsCollection
        Public ReadOnly Property Bands As New BandsCollection
        Public Property Browser As BrowserLevel
        Public Property CellPadding As Integer
        ''' <summary>A DataTable; DataBind adds one column per table column and keeps the rows.</summary>
        Public Property DataSource As Object

        Public Event PageIndexChanged(sender As Object, e As PageEventArgs)
        Public Event SortColumn(sender As Object, e As SortColumnEventArgs)
        Public Event ColumnMove(sender As Object, e As ColumnEventArgs)
        Public Event ColumnSizeChange(sender As Object, e As ColumnEventArgs)
        Public Event InitializeDataSource(sender As Object, e As UltraGridEventArgs)

        ''' <summary>Drops the rows; the columns stay.</summary>
        Public Sub Clear()
            m_rows = Nothing
        End Sub

        Public Overrides Sub DataBind()
            MyBase.DataBind()
            m_rows = TryCast(DataSource, DataTable)
            If m_rows Is Nothing Then Return
            For Each dc As DataColumn In m_rows.Columns
                If Columns.IndexOf(dc.ColumnName) < 0 Then
                    Dim c As New UltraGridColumn With {.Key = dc.ColumnName, .BaseColumnName = dc.ColumnName, .DataType = dc.DataType.FullName}
                    c.Header.Caption = dc.ColumnName
                    Columns.Add(c)
                End If
            Next
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If Page IsNot Nothing AndAlso Page.IsPostBack Then RaiseEvent InitializeDataSource(Me, New UltraGridEventArgs)
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            ' makes the page emit __doPostBack
            If Page IsNot Nothing Then Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim a = If(eventArgument, "")
            Dim i = a.IndexOf(":"c), j = a.LastIndexOf(":"c), n As Integer
            If i <= 0 Then Return
            Select Case a.Substring(0, i)
                Case "sort"
                    Dim c = Columns.IndexOf(a.Substring(i + 1))
                    If c >= 0 Then RaiseEvent SortColumn(Me, New SortColumnEventArgs(c))
                Case "size", "move"
                    If j <= i OrElse Not Integer.TryParse(a.Substring(j + 1), n) Then Return
                    Dim col = Columns.FromKey(a.Substring(i + 1, j - i - 1))
                    If col Is Nothing Then Return
                    If a(0) = "s"c Then
                        Dim ea As New ColumnEventArgs(col, Unit.Pixel(n))
                        RaiseEvent ColumnSizeChange(Me, ea)
                        If Not ea.Cancel Then col.Width = Unit.Pixel(n)
                    Else
                        Dim old = col.Index
                        Columns.RemoveAt(old)
                        Columns.Insert(Math.Max(0, Math.Min(n, Columns.Count)), col)
                        Dim ea As New ColumnEventArgs(col, old)
                        RaiseEvent ColumnMove(Me, ea)
                        If ea.Cancel AndAlso col.Index >= 0 Then
                            Columns.Remove(col)
                            Columns.Insert(Math.Min(old, Columns.Count), col)
                        End If
                    End If
            End Select
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute("data-uniqueid", UniqueID)
            Dim kd = DisplayLayout.ClientSideEvents.KeyDownHandler
            If Not String.IsNullOrEmpty(kd) Then
                writer.AddAttribute("tabindex", "0")
                writer.AddAttribute("onkeydown", kd & "('" & ClientID & "',event)")
            End If
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim L = DisplayLayout, id = ClientID, sb As New StringBuilder
            Dim band = If(Bands.Count > 0, Bands(0), Nothing)
            Dim vis = Columns.Where(Function(c) Not c.Hidden).ToList()

            Dim sel = L.SelectedRowStyleDefault.CssText() & ";" & If(band Is Nothing, "", band.SelectedRowStyle.CssText())
            sb.Append("<style>#").Append(id).Append(" tr.sel td{").Append(Important(sel)).Append("}</style>")

            Dim st = L.SelectTypeRowDefault
            If band IsNot Nothing AndAlso band.SelectTypeRow <> SelectType.NotSet Then st = band.SelectTypeRow
            sb.Append("<table id=""").Append(id).Append("_t"" cellspacing=""0"" cellpadding=""").Append(CellPadding)
            sb.Append(""" style=""").Append(A("border-collapse:collapse;" & L.FrameStyle.CssText())).Append("""")
            sb.Append(" data-select=""").Append(st.ToString).Append("""")
            If band IsNot Nothing AndAlso Not String.IsNullOrEmpty(band.DataKeyField) Then sb.Append(" data-key-field=""").Append(A(band.DataKeyField)).Append("""")
            If st <> SelectType.None Then
                sb.Append(" onclick=""var r=event.target.closest('tbody tr');if(!r)return;")
                If st = SelectType.Extended Then sb.Append("if(event.ctrlKey){r.classList.toggle('sel');return;}")
                sb.Append("var s=this.querySelectorAll('tr.sel');for(var i=0;i<s.length;i++)s[i].classList.remove('sel');r.classList.add('sel');""")
            End If
            Dim dbl = L.ClientSideEvents.DblClickHandler
            If Not String.IsNullOrEmpty(dbl) Then
                sb.Append(" ondblclick=""var r=event.target.closest('tbody tr');if(r)").Append(A(dbl)).Append("('").Append(id).Append("',r.getAttribute('data-key'),event);""")
            End If
            sb.Append(">")

            ' header
            Dim hdr = L.HeaderStyleDefault.CssText()
            sb.Append("<thead><tr>")
            For Each c In vis
                sb.Append("<th data-col=""").Append(A(c.Key)).Append("""")
                If Not String.IsNullOrEmpty(c.Header.Title) Then sb.Append(" title=""").Append(A(c.Header.Title)).Append("""")
                Dim css = hdr
                If Not c.Width.IsEmpty Then css &= ";width:" & c.Width.ToString(CultureInfo.InvariantCulture)
                sb.Append(" style=""").Append(A(css)).Append(""">")
                Dim cap = H(If(c.Header.Caption, c.Key))
                If L.AllowSortingDefault = AllowSorting.Yes AndAlso c.SortIndicator <> SortIndicator.Disabled Then
                    cap = "<a style=""color:inherit;text-decoration:none"" href=""" & A(Link("sort:" & c.Key)) & """>" & cap & "</a>"
                End If
                sb.Append(cap)
                If c.SortIndicator = SortIndicator.Ascending Then sb.Append(" &#9650;")
                If c.SortIndicator = SortIndicator.Descending Then sb.Append(" &#9660;")
                sb.Append("</th>")
            Next
            sb.Append("</tr></thead><tbody>")

            ' rows
            If m_rows IsNot Nothing Then
                Dim keyCol = If(band Is Nothing OrElse String.IsNullOrEmpty(band.DataKeyField), Nothing, m_rows.Columns(band.DataKeyField))
                Dim rowCss = L.RowStyleDefault.CssText(), altCss = L.RowAlternateStyleDefault.CssText()
                Dim cellCss = vis.Select(Function(c) c.CellStyle.CssText()).ToArray()
                Dim src = vis.Select(Function(c) If(c.BaseColumnName IsNot Nothing AndAlso m_rows.Columns.Contains(c.BaseColumnName), m_rows.Columns(c.BaseColumnName), Nothing)).ToArray()
                Dim rowH = If(L.RowHeightDefault.IsEmpty, "", " style=""height:" & L.RowHeightDefault.ToString(CultureInfo.InvariantCulture) & """")
                For r = 0 To m_rows.Rows.Count - 1
                    Dim dr = m_rows.Rows(r)
                    If dr.RowState = DataRowState.Deleted Then Continue For
                    sb.Append("<tr")
                    If keyCol IsNot Nothing Then sb.Append(" data-key=""").Append(A(Convert.ToString(dr(keyCol), CultureInfo.InvariantCulture))).Append("""")
                    sb.Append(rowH).Append(">")
                    For k = 0 To vis.Count - 1
                        Dim css = rowCss & If(r Mod 2 = 1, ";" & altCss, "") & ";" & cellCss(k)
                        Dim v = If(src(k) Is Nothing, Nothing, dr(src(k)))
                        sb.Append("<td style=""").Append(A(css)).Append(""">")
                        sb.Append(If(v Is Nothing OrElse IsDBNull(v), "&nbsp;", H(Convert.ToString(v))))
                        sb.Append("</td>")
                    Next
                    sb.Append("</tr>")
                Next
            End If
            sb.Append("</tbody>")

            sb.Append("</table>")
            writer.Write(sb.ToString())
        End Sub

        Private Function Link(arg As String) As String
            Return "javascript:__doPostBack('" & UniqueID & "','" & arg.Replace("\", "\\").Replace("'", "\'") & "')"
        End Function

        Private Shared Function Important(css As String) As String
            Return String.Join(";", css.Split(";"c).Where(Function(s) s.Trim <> "").Select(Function(s) s.Trim & " !important"))
        End Function

        Private Shared Function A(s As String) As String
            Return HttpUtility.HtmlAttributeEncode(If(s, ""))
        End Function

        Private Shared Function H(s As String) As String
            Return HttpUtility.HtmlEncode(If(s, ""))
        End Function
    End Class

End Namespace
