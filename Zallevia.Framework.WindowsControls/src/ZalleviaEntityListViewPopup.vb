' Opens entity list forms, either from a saved view or from a SQL query. The SQL path decides by
' result size. With no data rows it shows a message and disposes the form. With exactly one row it
' opens that record directly through the application. With more rows it shows the list.
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Public Class ZalleviaEntityListViewPopup

    Public Sub New()
    End Sub

    Public Sub SetID(ByVal ViewID As Long, ByVal EntityID As Long, ByVal UserCredential As UserCredentials, ByVal Caption As String)
        Dim frm As New EntityListForm
        frm.OpenView(ViewID, EntityID, UserCredential)
        frm.Text = Caption
        frm.SetCaption(Caption)
        frm.Show()
    End Sub

    ''' <summary>
    ''' Delegates to the full overload, taking the base view name from StringLookup.
    ''' </summary>
    Public Sub SetViewSQL(ByVal SQL As String, ByVal EntityID As Long, ByVal UserCredential As UserCredentials, ByVal Caption As String)
        SetViewSQL(SQL, EntityID, UserCredential, Caption, StringLookup.Decode(""))
    End Sub

    Public Sub SetViewSQL(ByVal SQL As String, ByVal EntityID As Long, ByVal UserCredential As UserCredentials, ByVal Caption As String, ByVal BaseViewName As String)
        Dim frm As New EntityListForm
        frm.OpenViewSql(SQL, EntityID, UserCredential, BaseViewName)
        ' Rows counts the header row, so 1 or less means no records and 2 means exactly one.
        If frm.elvView.Rows <= 1 Then
            ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒯᒲᒷᒭᓈᒷᒸᓈᒻᒮᒬᒸᒻᒭᒼᓈᒯᒸᒾᒷᒭ"), StringLookup.Decode("ᒽᓑᓎᓛᓎᒉᓠᓎᓛᓎᒉᓗᓘᒉᓛᓎᓌᓘᓛᓍᓜᒉᓝᓑᓊᓝᒉᓖᓊᓝᓌᓑᒉᓢᓘᓞᓛᒉᓜᓎᓊᓛᓌᓑᒉᓌᓛᓒᓝᓎᓛᓒᓊᒗ"), UserCredential, MsgBoxStyle.Information, StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒉᒯᓒᓗᓍ"), StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒪᒹᒽᒲᒯᓂᓈᒯᒲᒷᒭᓈᒬᒪᒹᒽᒲᒸᒷ"), Nothing)
            frm.Dispose()
        ElseIf frm.elvView.Rows = 2 Then
            ' The record is opened only when the value read from data row 1 is numeric. Otherwise
            ' the form is disposed and nothing is shown.
            If IsNumeric(frm.elvView.GetData(1, StringLookup.Decode("ᒲᒭ"))) Then
                Dim recordID As Long = CLng(frm.elvView.GetData(1, StringLookup.Decode("ᒲᒭ")))
                Dim app As New ZalleviaApplication(UserCredential)
                Dim entityName As String = app.GetEntityName(EntityID)
                ' An empty entity name for EntityID skips the display.
                If entityName.Length > 0 Then
                    app.DisplayEntityRecord(entityName, recordID)
                End If
            End If
            frm.Dispose()
        Else
            ' Reached with two or more data rows.
            frm.Text = Caption
            frm.SetCaption(Caption)
            frm.Show()
        End If
    End Sub

End Class
