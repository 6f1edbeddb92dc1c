Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository

Namespace WindowsControls

  ''' <summary>A part of a form that shows a record: configured with a context, it moves data both ways.</summary>
  Public Interface IFormComponent
    Sub FormComponentConfig(context As ZalleviaFormTemplateContext)
    ''' <summary>Moves the controls' values into the record.</summary>
    Sub TransferDataToObject(ByRef Cancel As Boolean)
    ''' <summary>Moves the record's values into the controls.</summary>
    Sub Refresh()
    Sub Show()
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

    Public Property DataField As String = ""
    Public Overridable Property Value As Object
  End Class

  ''' <summary>A labelled text box bound to one field.</summary>
  Public Class ZalleviaTextBox
    Inherits ZalleviaDataFieldControlBase

    Public ReadOnly Property Label As New Label With {.Dock = DockStyle.Left, .Width = 130, .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly _text As New TextBox With {.Dock = DockStyle.Fill}

    Public Sub New()
      Height = _text.Height + 4
      Controls.Add(_text)
      Controls.Add(Label)
    End Sub

    Public Overrides Property Value As Object
      Get
        Return _text.Text
      End Get
      Set(value As Object)
        _text.Text = If(value Is Nothing OrElse IsDBNull(value), "", CStr(value))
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
    Friend ReadOnly FieldNames As New List(Of String)

    Public Property FormTemplateID As Long = -1
    Public Property RecievesFormTemplateLoadedEvent As Boolean

    Public Sub New()
      AutoScroll = True
    End Sub

    Public Sub FormComponentConfig(context As ZalleviaFormTemplateContext) Implements IFormComponent.FormComponentConfig
      _context = context
      Controls.Clear()
      For i = FieldNames.Count - 1 To 0 Step -1
        Dim field = context.GE.Fields(FieldNames(i))
        Dim box As New ZalleviaTextBox With {.DataField = FieldNames(i), .Dock = DockStyle.Top, .Name = "fld" & FieldNames(i)}
        box.Label.Text = If(field Is Nothing, FieldNames(i), field.DisplayNameWCulture)
        Controls.Add(box)
      Next
    End Sub

    Public Sub TransferDataToObject(ByRef Cancel As Boolean) Implements IFormComponent.TransferDataToObject
      For Each box In Controls.OfType(Of ZalleviaDataFieldControlBase)()
        If _context.GE.Fields(box.DataField) IsNot Nothing Then _context.GE.SetValue(box.DataField, box.Value)
      Next
    End Sub

    Public Overrides Sub Refresh() Implements IFormComponent.Refresh
      If _context IsNot Nothing Then
        For Each box In Controls.OfType(Of ZalleviaDataFieldControlBase)()
          box.Value = _context.GE.GetValue(box.DataField)
        Next
      End If
      MyBase.Refresh()
    End Sub

    Public Shadows Sub Show() Implements IFormComponent.Show
      Refresh()
      MyBase.Show()
    End Sub
  End Class

  Public NotInheritable Class FormTemplateLayoutGlobals
    Private Sub New()
    End Sub

    ''' <summary>A layout for the form template with that ID, its fields read from the database.</summary>
    Public Shared Function GetLayoutControl(data As DataAction, formTemplateID As Long, repository As ZalleviaObjectRepository) As FormTemplateLayout
      Dim layout As New FormTemplateLayout With {.FormTemplateID = formTemplateID}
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
      Dim value = data.GetDataTableParametrized("SELECT FormTemplateID FROM Entities WHERE Name = @Name", CommandType.Text,
        {data.GetDataParameter("@Name", SqlDbType.NVarChar, entityName)}).Rows.Cast(Of DataRow).Select(Function(r) r(0)).FirstOrDefault()
      Return If(value Is Nothing OrElse IsDBNull(value), -1, CLng(value))
    End Function
  End Class

  Public Interface IZalleviaFormTemplateHost
  End Interface

  ''' <summary>Named by the wizard form's fields; it raises nothing.</summary>
  Public Class ZalleviaEventFire
  End Class

End Namespace
