' Small stand-in for Infragistics.WebUI.WebDataInput (an image button and its ButtonEventArgs), written for this project from 001 and what it uses of the framework's WebActiveButton.
Namespace Infragistics.WebUI.WebDataInput

    Public Class ButtonEventArgs : Inherits EventArgs : End Class

    Public Class ButtonImage
        Public Property Url As String
    End Class

    Public Class ButtonAppearance
        Public ReadOnly Property Image As New ButtonImage
    End Class

    Public Class ButtonClientSideEvents
        ''' <summary>Name of a JavaScript function(oButton, oEvent); returning false or setting oEvent.cancel stops the postback.</summary>
        Public Property Click As String
    End Class

    ''' <summary>A button showing Appearance.Image (DisabledAppearance.Image when disabled) and Text.
    ''' A postback to its UniqueID (any argument) raises Click; with AutoPostBack a click posts back itself.</summary>
    Public Class WebImageButton
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Button)
        End Sub

        Public Property Text As String
        Public Property AutoPostBack As Boolean
        Public ReadOnly Property Appearance As New ButtonAppearance
        Public ReadOnly Property DisabledAppearance As New ButtonAppearance
        Public ReadOnly Property ClientSideEvents As New ButtonClientSideEvents

        Public Event Click(sender As Object, e As ButtonEventArgs)

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            If IsEnabled Then RaiseEvent Click(Me, New ButtonEventArgs)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute("type", "button")
            writer.AddAttribute("data-uniqueid", UniqueID)
            Dim js = ""
            If Not String.IsNullOrEmpty(ClientSideEvents.Click) Then js = "if(" & ClientSideEvents.Click & "(this,event)===false||event.cancel)return;"
            If AutoPostBack AndAlso Page IsNot Nothing Then js &= Page.ClientScript.GetPostBackEventReference(Me, "") & ";"
            If js <> "" Then writer.AddAttribute("onclick", js)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim url = Appearance.Image.Url
            If Not IsEnabled AndAlso Not String.IsNullOrEmpty(DisabledAppearance.Image.Url) Then url = DisabledAppearance.Image.Url
            If Not String.IsNullOrEmpty(url) Then
                writer.Write("<img alt="""" style=""vertical-align:middle"" src=""" & HttpUtility.HtmlAttributeEncode(ResolveClientUrl(url)) & """/>")
            End If
            If Not String.IsNullOrEmpty(Text) Then writer.Write(HttpUtility.HtmlEncode(Text))
        End Sub
    End Class

End Namespace
