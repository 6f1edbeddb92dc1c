' A small working replacement for the framework's labelled field controls and link box, written for this
' project from the list view's property page.
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace WindowsControls

  ''' <summary>A field control with a label on its left.</summary>
  Public Class ZalleviaLabeledFieldControl
    Inherits ZalleviaDataFieldControlBase

    ''' <summary>
    ''' Docked Left at a fixed 130-pixel width, so in ZalleviaLinkBox the label keeps its width and
    ''' the link fills the space left of the lookup button.
    ''' </summary>
    Public ReadOnly Property Label As New Label With {.Dock = DockStyle.Left, .Width = 130, .TextAlign = ContentAlignment.MiddleLeft}
    Public Property DataControl As Object
    Public Property DisableGeDataTransfer As Boolean
    ''' <summary>The label's font when the field is required.</summary>
    Public Property LabelRequiredFont As Font

    Public Property LabelText As String
      Get
        Return Label.Text
      End Get
      Set(value As String)
        Label.Text = value
      End Set
    End Property

    Public Property LabelAutoSize As Boolean
      Get
        Return Label.AutoSize
      End Get
      Set(value As Boolean)
        Label.AutoSize = value
      End Set
    End Property

    Public Property LabelFont As Font
      Get
        Return Label.Font
      End Get
      Set(value As Font)
        Label.Font = value
      End Set
    End Property

    Public Property LabelSize As Size
      Get
        Return Label.Size
      End Get
      Set(value As Size)
        Label.Size = value
      End Set
    End Property

    Public Property LabelTextAlign As ContentAlignment
      Get
        Return Label.TextAlign
      End Get
      Set(value As ContentAlignment)
        Label.TextAlign = value
      End Set
    End Property

    ''' <summary>
    ''' The getter reads Label.Visible, which is False whenever this control or one of its parents
    ''' is hidden, even after True was assigned.
    ''' </summary>
    Public Property ShowLabel As Boolean
      Get
        Return Label.Visible
      End Get
      Set(value As Boolean)
        Label.Visible = value
      End Set
    End Property
  End Class

  Public Enum BoundListBoxValueField
    GetValueFromDB
  End Enum

  ''' <summary>
  ''' A label, a link showing the name of the chosen record of EntityName (a click opens it) and a
  ''' lookup button that lists the entity's records (narrowed by HiddenFilter) to choose one.
  ''' </summary>
  Public Class ZalleviaLinkBox
    Inherits ZalleviaLabeledFieldControl

    Private ReadOnly _link As New LinkLabel With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly _lookup As New Button With {.Dock = DockStyle.Right, .Width = 24, .Text = "..."}
    Private _credentials As UserCredentials
    ''' <summary>
    ''' -1 stands for no record: the RecordID setter reads a name only for values above zero,
    ''' OpenRecord opens only such IDs, and Value maps Nothing and DBNull to -1.
    ''' </summary>
    Private _recordID As Long = -1
    ''' <summary>
    ''' Nothing means no font was assigned, so the LinkFont getter falls back to the link's current
    ''' font.
    ''' </summary>
    Private _linkFont As Font

    Public Event ValueChanged(sender As Object, oldValue As Object, newValue As Object)

    Public Property EntityID As Long
    Public Property EntityName As String = ""
    ''' <summary>A SQL condition that the listed records must meet.</summary>
    Public Property HiddenFilter As String
    Public Property NewRecordParameterString As String
    Public Property ValueField As BoundListBoxValueField
    Public Property HyperlinkEnabled As Boolean = True
    Public Property DisabledLinkFont As Font
    Public Property LookupCursor As Cursor = Cursors.WaitCursor

    ''' <summary>
    ''' Docking is laid out from the last control in Controls to the first, so Label (Left) and
    ''' _lookup (Right) claim their edges before _link, added first, fills the remainder; changing
    ''' the order of this array changes the layout.
    ''' </summary>
    Public Sub New()
      Height = 21
      Controls.AddRange(New Control() {_link, _lookup, Label})
      AddHandler _lookup.Click, Sub() Lookup()
      AddHandler _link.LinkClicked, Sub() OpenRecord()
    End Sub

    ''' <summary>
    ''' Call this before assigning RecordID or Value. The name is read only inside the RecordID
    ''' setter, and assigning the same ID again returns early, so a name skipped for lack of
    ''' credentials stays blank until the ID changes.
    ''' </summary>
    Public Sub SetUserCredential(credentials As UserCredentials)
      _credentials = credentials
    End Sub

    ''' <summary>The chosen record; setting it reads the record's name and raises ValueChanged.</summary>
    Public Property RecordID As Long
      Get
        Return _recordID
      End Get
      Set(value As Long)
        ' Assigning the current ID again neither re-reads the name nor raises ValueChanged.
        If value = _recordID Then Return
        Dim old = _recordID
        _recordID = value
        ' Cleared first, so a skipped lookup or an ID with no matching row leaves the link empty
        ' rather than showing the previous record's name.
        RecordName = ""
        If value > 0 AndAlso _credentials IsNot Nothing AndAlso EntityName <> "" Then
          ' Asks for the single ID, so at most its row comes back; Name is the alias that
          ' ListRecords gives the entity's name field. An unknown entity makes ListRecords throw
          ' out of this setter, after _recordID has already changed.
          Dim rows = ToolRecords.ListRecords(New ZalleviaApplication(_credentials), EntityName, Nothing, {value}).Rows
          If rows.Count > 0 Then RecordName = Convert.ToString(rows(0)("Name"))
        End If
        ' Raised whether or not a name was found, with the old and new IDs.
        RaiseEvent ValueChanged(Me, old, value)
      End Set
    End Property

    Public Property RecordName As String
      Get
        Return _link.Text
      End Get
      Set(value As String)
        _link.Text = value
      End Set
    End Property

    Public Overrides Property Value As Object
      Get
        Return RecordID
      End Get
      Set(value As Object)
        ' For example, DBNull gives -1 and an Integer 42 gives 42L; a value CLng cannot convert
        ' throws.
        RecordID = If(value Is Nothing OrElse IsDBNull(value), -1, CLng(value))
      End Set
    End Property

    Public Property LinkBoxEnabled As Boolean
      Get
        ' Only the lookup button is switched; the link stays clickable, since OpenRecord checks
        ' HyperlinkEnabled instead.
        Return _lookup.Enabled
      End Get
      Set(value As Boolean)
        _lookup.Enabled = value
      End Set
    End Property

    Public Property LinkColor As Color
      Get
        Return _link.LinkColor
      End Get
      Set(value As Color)
        _link.LinkColor = value
      End Set
    End Property

    Public Property DisabledLinkColor As Color
      Get
        Return _link.DisabledLinkColor
      End Get
      Set(value As Color)
        _link.DisabledLinkColor = value
      End Set
    End Property

    Public Property LinkFont As Font
      Get
        Return If(_linkFont, _link.Font)
      End Get
      Set(value As Font)
        _linkFont = value
        ApplyLinkFont()
      End Set
    End Property

    Public Property LinkCursor As Cursor
      Get
        Return _link.Cursor
      End Get
      Set(value As Cursor)
        _link.Cursor = value
      End Set
    End Property

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
      MyBase.OnEnabledChanged(e)
      ' Re-applied here so the disabled font takes effect as soon as Enabled changes.
      ApplyLinkFont()
    End Sub

    Private Sub ApplyLinkFont()
      ' When disabled with DisabledLinkFont Nothing, LinkFont is used; if LinkFont was never
      ' assigned either, its getter returns _link.Font, so the font stays as it is.
      _link.Font = If(Enabled, LinkFont, If(DisabledLinkFont, LinkFont))
    End Sub

    Private Sub OpenRecord()
      If HyperlinkEnabled AndAlso _recordID > 0 AndAlso _credentials IsNot Nothing Then
        Call New ZalleviaApplication(_credentials).DisplayEntityRecord(EntityName, _recordID)
      End If
    End Sub

    Private Sub Lookup()
      ' Without credentials a click does nothing.
      If _credentials Is Nothing Then Return
      Dim records As DataTable
      System.Windows.Forms.Cursor.Current = LookupCursor
      ' Finally restores the default cursor even when the query throws; the exception still
      ' propagates and no picker is shown.
      Try
        records = ToolRecords.ListRecords(New ZalleviaApplication(_credentials), EntityName, HiddenFilter, Nothing)
      Finally
        System.Windows.Forms.Cursor.Current = Cursors.Default
      End Try
      ' Disposing the form also disposes the list and button, because they are in its Controls.
      Using picker As New Form With {.Text = LabelText, .Size = New Size(320, 360), .StartPosition = FormStartPosition.CenterParent}
        ' DisplayMember and ValueMember match the ID and Name columns that ListRecords returns.
        Dim list As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "Name", .ValueMember = "ID", .DataSource = records}
        Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
        picker.Controls.AddRange(New Control() {list, ok})
        picker.AcceptButton = ok
        ' Setting DialogResult on a modal form closes it, so a double-click acts like OK.
        AddHandler list.DoubleClick, Sub() picker.DialogResult = DialogResult.OK
        ' SelectedValue is Nothing when the list is empty. The chosen ID goes through the RecordID
        ' setter, which reads its name and raises ValueChanged only if the ID differs.
        If picker.ShowDialog(FindForm()) = DialogResult.OK AndAlso list.SelectedValue IsNot Nothing Then RecordID = CLng(list.SelectedValue)
      End Using
    End Sub
  End Class

  ''' <summary>Reads records of an entity as ID and Name for this project's record pickers.</summary>
  Friend Module ToolRecords

    ''' <summary>The records that meet the condition (when given) and have one of the IDs (when given), by name.</summary>
    Friend Function ListRecords(app As ZalleviaApplication, entityName As String, condition As String, ids As IList(Of Long)) As DataTable
      Dim info = app.Entity(entityName)
      If info Is Nothing Then Throw New ArgumentException("Unknown entity " & entityName, NameOf(entityName))
      Dim filters As New List(Of String)
      Dim parameters As New List(Of IDataParameter)
      ' The parentheses keep an OR inside the condition from binding with the AND that joins it to
      ' the ID filter.
      If Not String.IsNullOrWhiteSpace(condition) Then filters.Add("(" & condition & ")")
      If ids IsNot Nothing Then
        ' For example, ids {7, 9} give "[ID] IN (@id0, @id1)" with parameters @id0 = 7 and @id1 =
        ' 9; the names come from the list position, so they match the parameters added on the next
        ' line.
        filters.Add("[ID] IN (" & String.Join(", ", ids.Select(Function(id, i) "@id" & i)) & ")")
        parameters.AddRange(ids.Select(Function(id, i) app.Parameter("@id" & i, id)))
      End If
      ' The result has the form "SELECT [ID], [<NameField>] AS Name FROM <db>..<table> WHERE
      ' (<condition>) AND [ID] IN (...) ORDER BY 2". ORDER BY 2 sorts by the name column, and the
      ' alias Name is the column the callers read.
      Dim sql = "SELECT [ID], [" & info.NameField & "] AS Name FROM " & info.BaseDatabase & ".." & info.BaseTable &
                If(filters.Count = 0, "", " WHERE " & String.Join(" AND ", filters)) & " ORDER BY 2"
      Return app.Query(sql, parameters.ToArray())
    End Function
  End Module

End Namespace
