Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository

Namespace WindowsControls

  ''' <summary>A part of a form that shows a record: configured with a context, it moves data both ways.</summary>
  Public Interface IFormComponent
    ''' <summary>
    ''' Each event has its own delegate type with the usual sender and EventArgs pair, and
    ''' implementers declare their events against these types.
    ''' </summary>
    Delegate Sub ClickEventHandler(sender As Object, e As EventArgs)
    Delegate Sub DoubleClickEventHandler(sender As Object, e As EventArgs)
    Delegate Sub GotFocusEventHandler(sender As Object, e As EventArgs)
    Delegate Sub LostFocusEventHandler(sender As Object, e As EventArgs)
    Delegate Sub ValueChangedEventHandler(sender As Object, e As EventArgs)
    Event Click As ClickEventHandler
    Event DoubleClick As DoubleClickEventHandler
    Event GotFocus As GotFocusEventHandler
    Event LostFocus As LostFocusEventHandler
    Event ValueChanged As ValueChangedEventHandler

    ''' <summary>
    ''' The control to place on a form; FormTemplateLayout returns itself.
    ''' </summary>
    ReadOnly Property Control As Control
    ReadOnly Property FormTemplateContext As ZalleviaFormTemplateContext
    ''' <summary>
    ''' In FormTemplateLayout this stores the context and rebuilds the field boxes, so it must run
    ''' before TransferDataToObject or Refresh can reach the record.
    ''' </summary>
    Sub FormComponentConfig(context As ZalleviaFormTemplateContext)
    ''' <summary>Moves the controls' values into the record.</summary>
    Sub TransferDataToObject(ByRef Cancel As Boolean)
    ''' <summary>Moves the record's values into the controls.</summary>
    Sub Refresh()
    Sub Show()
    ''' <summary>
    ''' When refresh is True, FormTemplateLayout loads the record's values before showing; the
    ''' parameterless Show passes True.
    ''' </summary>
    Sub Show(refresh As Boolean)
    Sub Hide()
  End Interface

  ''' <summary>The record a form template shows, with the template's properties.</summary>
  Public Class ZalleviaFormTemplateContext
    Inherits ZalleviaContext

    Public Property GE As ZalleviaGenericEntityBase

    Public Sub New(ge As ZalleviaGenericEntityBase)
      Me.GE = ge
    End Sub
  End Class

  ''' <summary>A control bound to one field of the record.</summary>
  Public Class ZalleviaDataFieldControlBase
    Inherits UserControl

    ''' <summary>
    ''' The name of the field, used with the record's GetValue and SetValue calls.
    ''' </summary>
    Public Property DataField As String = ""
    Public Overridable Property Value As Object
  End Class

  ''' <summary>A labelled text box bound to one field.</summary>
  Public Class ZalleviaTextBox
    Inherits ZalleviaLabeledFieldControl

    ''' <summary>
    ''' The inner box fills the control, and Value, Text and the formatting properties below all
    ''' read or write it directly.
    ''' </summary>
    Private ReadOnly _text As New TextBox With {.Dock = DockStyle.Fill}

    ''' <summary>A format string for the values shown; empty shows them as they are.</summary>
    Public Property FormatString As String = ""

    Public Sub New()
      ' The control is 4 pixels taller than the inner box's own height.
      Height = _text.Height + 4
      Controls.Add(_text)
      Controls.Add(Label)
    End Sub

    ''' <summary>
    ''' The getter returns the box's text as a String, so a number or date that was set comes back
    ''' as text, with any FormatString formatting still applied.
    ''' </summary>
    Public Overrides Property Value As Object
      Get
        Return _text.Text
      End Get
      Set(value As Object)
        ' Nothing and DBNull show as empty; otherwise the value goes through CStr when there is no
        ' format string, or through Format when there is one; for example, 3.5 with "0.00" shows
        ' as "3.50".
        _text.Text = If(value Is Nothing OrElse IsDBNull(value), "", If(String.IsNullOrEmpty(FormatString), CStr(value), Format(value, FormatString)))
      End Set
    End Property

    Public Overrides Property Text As String
      Get
        Return _text.Text
      End Get
      Set(value As String)
        _text.Text = value
      End Set
    End Property

    Public Property MaxLength As Integer
      Get
        Return _text.MaxLength
      End Get
      Set(value As Integer)
        _text.MaxLength = value
      End Set
    End Property

    Public Property MultiLine As Boolean
      Get
        Return _text.Multiline
      End Get
      Set(value As Boolean)
        _text.Multiline = value
      End Set
    End Property

    Public Property PasswordChar As Char
      Get
        Return _text.PasswordChar
      End Get
      Set(value As Char)
        _text.PasswordChar = value
      End Set
    End Property

    Public Property ScrollBars As ScrollBars
      Get
        Return _text.ScrollBars
      End Get
      Set(value As ScrollBars)
        _text.ScrollBars = value
      End Set
    End Property

    Public Property TextAlign As HorizontalAlignment
      Get
        Return _text.TextAlign
      End Get
      Set(value As HorizontalAlignment)
        _text.TextAlign = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Lays out a form template from the database: one field control per template field, in
  ''' sequence, bound to the context's record.
  ''' </summary>
  Public Class FormTemplateLayout
    Inherits UserControl
    Implements IFormComponent

    Private _context As ZalleviaFormTemplateContext
    ''' <summary>
    ''' Field names in display order, filled by GetLayoutControl or by the form's fallback;
    ''' FormComponentConfig reads this list, so changes after configuring need another
    ''' FormComponentConfig call.
    ''' </summary>
    Friend ReadOnly FieldNames As New List(Of String)

    ''' <summary>
    ''' These four events are implemented privately, so handlers can attach to them only through an
    ''' IFormComponent reference.
    ''' </summary>
    Private Event ComponentClick As IFormComponent.ClickEventHandler Implements IFormComponent.Click
    Private Event ComponentDoubleClick As IFormComponent.DoubleClickEventHandler Implements IFormComponent.DoubleClick
    Private Event ComponentGotFocus As IFormComponent.GotFocusEventHandler Implements IFormComponent.GotFocus
    Private Event ComponentLostFocus As IFormComponent.LostFocusEventHandler Implements IFormComponent.LostFocus
    Public Event ValueChanged As IFormComponent.ValueChangedEventHandler Implements IFormComponent.ValueChanged

    ''' <summary>
    ''' -1 is the same value GetEntityFormTemplateID gives when an entity names no template.
    ''' </summary>
    Public Property FormTemplateID As Long = -1
    Public Property RecievesFormTemplateLoadedEvent As Boolean

    Public Sub New()
      ' Lets a template with more fields than fit in the control scroll.
      AutoScroll = True
    End Sub

    Public Sub FormComponentConfig(context As ZalleviaFormTemplateContext) Implements IFormComponent.FormComponentConfig
      _context = context
      ' Clearing first means a second call replaces the boxes instead of adding a second set.
      Controls.Clear()
      ' The loop runs backwards because top-docked controls stack from the last one added; for
      ' fields A, B and C it adds C, B, A, which shows A at the top.
      For i = FieldNames.Count - 1 To 0 Step -1
        ' When the lookup gives Nothing, the label falls back to the raw field name.
        Dim field = context.GE.Fields(FieldNames(i))
        ' Each box is named "fld" plus the field name, for example "fldCity".
        Dim box As New ZalleviaTextBox With {.DataField = FieldNames(i), .Dock = DockStyle.Top, .Name = "fld" & FieldNames(i)}
        box.Label.Text = If(field Is Nothing, FieldNames(i), field.DisplayNameWCulture)
        Controls.Add(box)
      Next
    End Sub

    ''' <summary>
    ''' Writes each box's Value into the record with SetValue, skipping boxes whose DataField the
    ''' record has no field for. Only direct child controls are visited, and the context set by
    ''' FormComponentConfig is required.
    ''' </summary>
    Public Sub TransferDataToObject(ByRef Cancel As Boolean) Implements IFormComponent.TransferDataToObject
      For Each box In Controls.OfType(Of ZalleviaDataFieldControlBase)()
        If _context.GE.Fields(box.DataField) IsNot Nothing Then _context.GE.SetValue(box.DataField, box.Value)
      Next
    End Sub

    ''' <summary>
    ''' This overrides Control.Refresh, so any Refresh call on the layout reloads every bound box
    ''' from the record before repainting; without a context, it only repaints.
    ''' </summary>
    Public Overrides Sub Refresh() Implements IFormComponent.Refresh
      If _context IsNot Nothing Then
        For Each box In Controls.OfType(Of ZalleviaDataFieldControlBase)()
          box.Value = _context.GE.GetValue(box.DataField)
        Next
      End If
      MyBase.Refresh()
    End Sub

    ''' <summary>
    ''' Because these methods shadow the base methods, a call through a Control-typed reference runs
    ''' the base Show and skips the refresh.
    ''' </summary>
    Public Shadows Sub Show() Implements IFormComponent.Show
      Show(True)
    End Sub

    Public Shadows Sub Show(refresh As Boolean) Implements IFormComponent.Show
      If refresh Then Me.Refresh()
      MyBase.Show()
    End Sub

    Public Shadows Sub Hide() Implements IFormComponent.Hide
      MyBase.Hide()
    End Sub

    Public ReadOnly Property Control As Control Implements IFormComponent.Control
      Get
        Return Me
      End Get
    End Property

    Public ReadOnly Property FormTemplateContext As ZalleviaFormTemplateContext Implements IFormComponent.FormTemplateContext
      Get
        Return _context
      End Get
    End Property
  End Class

  ''' <summary>Creates form template layouts for the controls that show one.</summary>
  Public NotInheritable Class Globals
    Private Sub New()
    End Sub

    Public Shared Sub CreateFormTemplateLayoutControl(parent As Control, ByRef layout As FormTemplateLayout, formTemplateID As Long, app As ZalleviaApplication, repository As ZalleviaObjectRepository)
      ' Replaces the caller's layout variable with a new layout whose field list is read for
      ' formTemplateID.
      layout = FormTemplateLayoutGlobals.GetLayoutControl(New DataAction(app.UserCredentials), formTemplateID, repository)
    End Sub
  End Class

  Public NotInheritable Class FormTemplateLayoutGlobals
    Private Sub New()
    End Sub

    ''' <summary>A layout for the form template with that ID, its fields read from the database.</summary>
    Public Shared Function GetLayoutControl(data As DataAction, formTemplateID As Long, repository As ZalleviaObjectRepository) As FormTemplateLayout
      Dim layout As New FormTemplateLayout With {.FormTemplateID = formTemplateID}
      ' Ordering by Sequence and then by ID keeps fields with equal Sequence values in a fixed
      ' order. The ID is passed as BigInt to match the Long argument.
      For Each row As DataRow In data.GetDataTableParametrized("SELECT FieldName FROM FormTemplateFields WHERE FormTemplateID = @ID ORDER BY Sequence, ID",
          CommandType.Text, {data.GetDataParameter("@ID", SqlDbType.BigInt, formTemplateID)}).Rows
        layout.FieldNames.Add(CStr(row(0)))
      Next
      Return layout
    End Function
  End Class

  ''' <summary>Finds the form templates that entities name.</summary>
  Public Class ZalleviaFormTemplateHost
    Implements IZalleviaFormTemplateHost

    Public Function GetEntityFormTemplateID(entityName As String) As Long
      Dim data As New DataAction(Nothing)
      ' Takes the first column of the first matching row; FirstOrDefault gives Nothing when no
      ' entity has that name.
      Dim value = data.GetDataTableParametrized("SELECT FormTemplateID FROM Entities WHERE Name = @Name", CommandType.Text,
        {data.GetDataParameter("@Name", SqlDbType.NVarChar, entityName)}).Rows.Cast(Of DataRow).Select(Function(r) r(0)).FirstOrDefault()
      ' No row and a NULL FormTemplateID both give -1; for example, an unknown entity name returns
      ' -1.
      Return If(value Is Nothing OrElse IsDBNull(value), -1, CLng(value))
    End Function
  End Class

  ''' <summary>A control that hosts list views and hands them the parameters of its selected node.</summary>
  Public Class ViewContainer
    Inherits Panel

    Public Property ViewNodeSelected As Boolean
    Public Property ParamString As String = ""

    Public Function GenerateParamString() As String
      ' Returns ParamString unchanged.
      Return ParamString
    End Function
  End Class

  Public Interface IZalleviaFormTemplateHost
  End Interface

  ''' <summary>Named by the wizard form's fields; it raises nothing.</summary>
  Public Class ZalleviaEventFire
  End Class

End Namespace
