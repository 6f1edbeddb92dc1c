Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Namespace WindowsControls

  ''' <summary>
  ''' A wizard's button bar (Help, Back, Next, Finish, Cancel) and host of its step panels. Each
  ''' Before* event may cancel the button's own action: moving a step, or closing the form.
  ''' </summary>
  Public Class WizardControl
    Inherits UserControl

    ''' <summary>
    ''' A Before event passes Cancel by reference; when any handler sets it to True, the action and
    ''' its After event are both skipped.
    ''' </summary>
    Public Event BeforeBack(ByRef Cancel As Boolean)
    Public Event BeforeNext(ByRef Cancel As Boolean)
    Public Event BeforeFinish(ByRef Cancel As Boolean)
    Public Event BeforeCancel(ByRef Cancel As Boolean)
    Public Event AfterBack()
    Public Event AfterNext()
    Public Event AfterFinish()
    Public Event AfterCancel()
    Public Event HelpClicked()

    ''' <summary>
    ''' The controls dock from the last one added, so the line takes the top, Help docks left, and
    ''' the right side reads Back, Next, Finish, Cancel from left to right.
    ''' </summary>
    Private ReadOnly _help As New Button With {.Text = "Help", .Dock = DockStyle.Left}
    Private ReadOnly _back As New Button With {.Text = "< Back", .Dock = DockStyle.Right}
    Private ReadOnly _next As New Button With {.Text = "Next >", .Dock = DockStyle.Right}
    Private ReadOnly _finish As New Button With {.Text = "Finish", .Dock = DockStyle.Right}
    Private ReadOnly _cancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Right}
    Private ReadOnly _line As New Label With {.BorderStyle = BorderStyle.Fixed3D, .Height = 2, .Dock = DockStyle.Top}
    ''' <summary>
    ''' Step panels in step order, so a panel's index is its step number. AddPanel only tracks a
    ''' panel and its visibility; placing it in a container is up to the caller.
    ''' </summary>
    Private ReadOnly _panels As New List(Of Panel)
    Private _currentStep As Integer
    ''' <summary>
    ''' What the caller asks for; ShowStep combines these values with the step position to enable
    ''' Back and Next.
    ''' </summary>
    Private _backEnabled As Boolean = True
    Private _nextEnabled As Boolean = True

    Public Sub New()
      Padding = New Padding(3)
      Controls.AddRange(New Control() {_back, _next, _finish, _cancel, _help, _line})
      AddHandler _back.Click, Sub() Move(-1)
      AddHandler _next.Click, Sub() Move(1)
      AddHandler _finish.Click, Sub() DoFinish()
      AddHandler _cancel.Click, Sub() DoCancel()
      AddHandler _help.Click, Sub() DoHelp()
    End Sub

    Public Property ShowBack As Boolean
      Get
        Return _back.Visible
      End Get
      Set(value As Boolean)
        _back.Visible = value
      End Set
    End Property

    Public Property ShowNext As Boolean
      Get
        Return _next.Visible
      End Get
      Set(value As Boolean)
        _next.Visible = value
      End Set
    End Property

    Public Property ShowFinish As Boolean
      Get
        Return _finish.Visible
      End Get
      Set(value As Boolean)
        _finish.Visible = value
      End Set
    End Property

    Public Property ShowCancel As Boolean
      Get
        Return _cancel.Visible
      End Get
      Set(value As Boolean)
        _cancel.Visible = value
      End Set
    End Property

    Public Property ShowHelp As Boolean
      Get
        Return _help.Visible
      End Get
      Set(value As Boolean)
        _help.Visible = value
      End Set
    End Property

    Public Property ShowLine As Boolean
      Get
        Return _line.Visible
      End Get
      Set(value As Boolean)
        _line.Visible = value
      End Set
    End Property

    Public Property HelpEnabled As Boolean
      Get
        Return _help.Enabled
      End Get
      Set(value As Boolean)
        _help.Enabled = value
      End Set
    End Property

    Public Property FinishEnabled As Boolean
      Get
        Return _finish.Enabled
      End Get
      Set(value As Boolean)
        _finish.Enabled = value
      End Set
    End Property

    Public Property CancelEnabled As Boolean
      Get
        Return _cancel.Enabled
      End Get
      Set(value As Boolean)
        _cancel.Enabled = value
      End Set
    End Property

    ''' <summary>
    ''' Stored and then re-applied, so Back stays disabled on the first step even when this is set
    ''' to True.
    ''' </summary>
    Public Property BackEnabled As Boolean
      Get
        Return _backEnabled
      End Get
      Set(value As Boolean)
        _backEnabled = value
        ShowStep()
      End Set
    End Property

    Public Property NextEnabled As Boolean
      Get
        Return _nextEnabled
      End Get
      Set(value As Boolean)
        _nextEnabled = value
        ShowStep()
      End Set
    End Property

    ''' <summary>The step shown: its panel is visible, the others hidden.</summary>
    Public Property CurrentStep As Integer
      Get
        Return _currentStep
      End Get
      Set(value As Integer)
        ' The value is not clamped here; for example, 5 with three panels hides every panel and
        ' disables Next.
        _currentStep = value
        ShowStep()
      End Set
    End Property

    Private Sub ShowStep()
      For i = 0 To _panels.Count - 1
        _panels(i).Visible = (i = _currentStep)
      Next
      ' With three panels, step 0 disables Back and enables Next, and step 2 does the opposite,
      ' subject to BackEnabled and NextEnabled.
      _back.Enabled = _backEnabled AndAlso _currentStep > 0
      _next.Enabled = _nextEnabled AndAlso _currentStep < _panels.Count - 1
    End Sub

    Public Sub AddPanel(panel As Panel, show As Boolean)
      _panels.Add(panel)
      ' ShowStep runs right after, so the panel ends up visible only when its index equals the
      ' current step.
      panel.Visible = show
      ShowStep()
    End Sub

    Public Sub ClearPanels()
      ' Only the list is emptied; the panels' visibility, the current step and the button states
      ' are left as they are.
      _panels.Clear()
    End Sub

    Public Sub DoLocalization(credentials As UserCredentials)
      For Each button In {_help, _back, _next, _finish, _cancel}
        ' The resource key is "Wizard" plus the text with angle brackets and spaces trimmed, for
        ' example "< Back" becomes "WizardBack"; the current text serves as the default.
        button.Text = CultureUtility.GetCultureLocal("Wizard" & button.Text.Trim("<"c, ">"c, " "c), button.Text, credentials)
      Next
    End Sub

    Private Sub Move(direction As Integer)
      Dim cancel As Boolean
      If direction < 0 Then RaiseEvent BeforeBack(cancel) Else RaiseEvent BeforeNext(cancel)
      If cancel Then Return
      ' The step is clamped to the panel range, so Back on step 0 stays on 0 and still raises
      ' AfterBack; with no panels, the step becomes 0.
      CurrentStep = Math.Max(0, Math.Min(_panels.Count - 1, _currentStep + direction))
      If direction < 0 Then RaiseEvent AfterBack() Else RaiseEvent AfterNext()
    End Sub

    Public Sub DoFinish()
      Dim cancel As Boolean
      RaiseEvent BeforeFinish(cancel)
      If cancel Then Return
      ' AfterFinish runs before the form closes, so its handlers still see the open form.
      RaiseEvent AfterFinish()
      CloseForm(DialogResult.OK)
    End Sub

    Public Sub DoCancel()
      Dim cancel As Boolean
      RaiseEvent BeforeCancel(cancel)
      If cancel Then Return
      RaiseEvent AfterCancel()
      CloseForm(DialogResult.Cancel)
    End Sub

    Public Sub DoHelp()
      RaiseEvent HelpClicked()
    End Sub

    ''' <summary>
    ''' Does nothing when the control has no form or the form is being disposed. Setting
    ''' DialogResult closes a modal form; a modeless form needs the explicit Close.
    ''' </summary>
    Private Sub CloseForm(result As DialogResult)
      Dim form = FindForm()
      If form Is Nothing OrElse form.Disposing OrElse form.IsDisposed Then Return
      form.DialogResult = result
      If Not form.Modal Then form.Close()
    End Sub
  End Class

  ''' <summary>The names of a wizard's steps, the current one highlighted.</summary>
  Public Class StepList
    Inherits Control

    Private ReadOnly _items As New List(Of String)
    ''' <summary>
    ''' Starts at 0, so the first item is highlighted; an index outside the list highlights nothing.
    ''' </summary>
    Private _selectedIndex As Integer

    Public Sub New()
      ' Double buffering stops flicker while painting, and ResizeRedraw repaints the whole control
      ' when it is resized.
      SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property ShowHeader As Boolean

    Public Property SelectedIndex As Integer
      Get
        Return _selectedIndex
      End Get
      Set(value As Integer)
        _selectedIndex = value
        Invalidate()
      End Set
    End Property

    Public Sub AddItem(text As String)
      _items.Add(text)
      Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      MyBase.OnPaint(e)
      Dim lineHeight = Font.Height + 4
      ' Every row is the font height plus 4 pixels, and the header takes one row; for example, a
      ' 13-pixel font gives 17-pixel rows, and with the header, item 2 starts at 17 + 2 × 17 = 51.
      Dim top = If(ShowHeader, lineHeight, 0)
      If ShowHeader Then TextRenderer.DrawText(e.Graphics, "Steps", Font, New Point(2, 2), ForeColor)
      For i = 0 To _items.Count - 1
        Dim bounds As New Rectangle(0, top + i * lineHeight, Width, lineHeight)
        If i = _selectedIndex Then
          e.Graphics.FillRectangle(SystemBrushes.Highlight, bounds)
          TextRenderer.DrawText(e.Graphics, _items(i), New Font(Font, FontStyle.Bold), bounds, SystemColors.HighlightText, TextFormatFlags.VerticalCenter)
        Else
          TextRenderer.DrawText(e.Graphics, _items(i), Font, bounds, ForeColor, TextFormatFlags.VerticalCenter)
        End If
      Next
    End Sub
  End Class

End Namespace
