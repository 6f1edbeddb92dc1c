' Small working stand-in for Infragistics.Win (Appearance and its enums) and Infragistics.Shared, written for this project from its callers in 003.
Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public Enum GradientStyle
        [Default]
        None
        Vertical
    End Enum

    Public Enum TextTrimming
        [Default]
    End Enum

    Public Enum UIElementBorderStyle
        [Default]
    End Enum

    ''' <summary>Looks of a control, panel or tool: colours, vertical gradient and image.</summary>
    Public Class Appearance
        ''' <summary>An Image, an index (Integer) or a key (String) into the owner's ImageList.</summary>
        Public Property Image As Object
        Public Property BackColor As Color
        Public Property BackColor2 As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property ForeColor As Color
        Public Property TextHAlignAsString As String
        Public Property TextTrimming As TextTrimming

        Friend Sub PaintBack(g As Graphics, r As Rectangle)
            If r.Width <= 0 OrElse r.Height <= 0 OrElse BackColor.IsEmpty Then Return
            If BackGradientStyle = GradientStyle.Vertical AndAlso Not BackColor2.IsEmpty Then
                Using b As New Drawing2D.LinearGradientBrush(r, BackColor, BackColor2, Drawing2D.LinearGradientMode.Vertical)
                    g.FillRectangle(b, r)
                End Using
            Else
                Using b As New SolidBrush(BackColor)
                    g.FillRectangle(b, r)
                End Using
            End If
        End Sub

        Friend Sub ApplyImage(item As ToolStripItem)
            If TypeOf Image Is Image Then
                item.Image = CType(Image, Image)
            ElseIf TypeOf Image Is String Then
                item.ImageKey = CStr(Image)
            ElseIf TypeOf Image Is Integer Then
                item.ImageIndex = CInt(Image)
            End If
        End Sub
    End Class
End Namespace

Namespace Infragistics.Shared
    Public Class SubObjectBase
        Public Property Tag As Object
    End Class
End Namespace
