' Small working stand-in for Infragistics.Win.Misc (UltraLabel, UltraGroupBox), written for this project from its callers in 003.
Namespace Infragistics.Win.Misc

    Public Enum GroupBoxViewStyle
        [Default]
    End Enum

    ''' <summary>A caption drawn over the Appearance's background, cut with an ellipsis when too long.</summary>
    Public Class UltraLabel
        Inherits Control
        Private _app As Appearance

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        ' Reading it schedules a repaint, so the values set through the returned object show.
        Public Property Appearance As Appearance
            Get
                If _app Is Nothing Then _app = New Appearance()
                Invalidate()
                Return _app
            End Get
            Set(value As Appearance)
                _app = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Both border styles are only stored, and OnPaint draws no border. The real label draws
        ''' the borders they name.
        ''' </summary>
        Public Property BorderStyleInner As UIElementBorderStyle
        Public Property BorderStyleOuter As UIElementBorderStyle

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim fore As Color = ForeColor
            If _app IsNot Nothing Then
                _app.PaintBack(e.Graphics, ClientRectangle)
                If Not _app.ForeColor.IsEmpty Then fore = _app.ForeColor
            End If
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, fore,
                TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine)
        End Sub
    End Class

    ''' <summary>A container whose background is the Appearance (used as the "waiting" panel).</summary>
    Public Class UltraGroupBox
        Inherits Control
        Implements ISupportInitialize
        Private _app As Appearance

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public Property Appearance As Appearance
            Get
                If _app Is Nothing Then _app = New Appearance()
                Invalidate()
                Return _app
            End Get
            Set(value As Appearance)
                _app = value
                Invalidate()
            End Set
        End Property

        Public Property BackColorInternal As Color
            Get
                Return BackColor
            End Get
            Set(value As Color)
                BackColor = value
            End Set
        End Property

        ''' <summary>
        ''' ViewStyle is only stored. The box paints just the Appearance background, with no caption
        ''' from Text and no frame, unlike the real group box.
        ''' </summary>
        Public Property ViewStyle As GroupBoxViewStyle

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            If _app IsNot Nothing Then _app.PaintBack(e.Graphics, ClientRectangle)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
