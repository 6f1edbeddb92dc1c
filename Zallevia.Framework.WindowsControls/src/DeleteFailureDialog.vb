' Lists the errors that stopped a delete, one grid row per error, and lets the user open the
' dependencies behind any row. The constructor stores the application and error list and
' translates the title, label, button and column captions through CultureUtility. The Load handler
' then fills the grid. Double-click or Enter on a data row maps that row back to its error through
' a stored index and passes the error's dependencies to the application.
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic

Public Class DeleteFailureDialog
    Private mTheApp As ZalleviaApplication
    Private mDeleteErrors As DeleteErrors

    Public Sub New(ByVal application As ZalleviaApplication, ByVal EntityName As String, ByVal DeleteErrors As DeleteErrors)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mTheApp = application
        'Get translation for Form Title ( Dialog to display Error messages)
        Text = CultureUtility.GetCultureLocal("Dialog to display Error messages", Text, mTheApp.UserCredentials).Trim
        ' The translated title is used as a format pattern, so a {0} in it receives the entity
        ' name.
        Text = String.Format(Text, EntityName)
        mDeleteErrors = DeleteErrors
        'Get Culture text for label and buttons
        PopulateCultureLables()

    End Sub

    Private Sub PopulateCultureLables()
        btnClose.Text = CultureUtility.GetCultureLocal("Close", btnClose.Text, mTheApp.UserCredentials).Trim
        lblInstructions.Text = CultureUtility.GetCultureLocal("There are one or more errors associated with the selected records that preventing any of them from being deleted.  Choose a record to view a full description or to view dependencies.", lblInstructions.Text, mTheApp.UserCredentials).Trim
        ' Column captions are translated only when credentials exist, while the button and label
        ' translations above run either way.
        If Not IsNothing(mTheApp.UserCredentials) Then
            For i As Integer = 0 To flexErrors.Cols.Count - 1
                flexErrors.Cols(i).Caption = CultureUtility.GetCultureLocal(flexErrors.Cols(i).Caption, mTheApp.UserCredentials.CultureID, mTheApp.UserCredentials)
            Next
        End If
    End Sub

    Private Sub DeleteFailureDialog_Load(ByVal sender As Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles MyBase.Load
        If Not mDeleteErrors Is Nothing Then
            With Me.flexErrors
                ' The header row is pinned at the current default height before the default rises
                ' to 50, so only the added data rows get taller.
                .Rows(0).Height = .Rows.DefaultSize
                .Rows.DefaultSize = 50
                For i As Integer = 0 To mDeleteErrors.Count - 1
                    Dim dc As DeleteError = mDeleteErrors.Item(i)
                    Dim r As C1.Win.C1FlexGrid.Row = .Rows.Add
                    ' The error's list index is kept in the row, and the handlers look the error
                    ' up by this value rather than by grid position. Row 1 holds index 0 because
                    ' row 0 is the header.
                    r.Item(ELVConstants.ELVDeleteErrorsVisibleIndexColumn) = i
                    r.Item(ELVConstants.ELVDeleteErrorsRecordID) = dc.RecordID
                    If dc.HasDependencies Then
                        ' Rows with dependencies show text built from the dependency count instead
                        ' of the error description.
                        r.Item(ELVConstants.ELVDeleteErrorsError) = ELVConstants.ELVDeleteDependency(dc.Dependencies.Count)
                    Else
                        r.Item(ELVConstants.ELVDeleteErrorsError) = dc.ErrorDescription
                    End If

                Next
            End With
        End If
    End Sub

    Private Sub flexErrors_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles flexErrors.DoubleClick
        ' Row 0 is the header and is excluded, so only data rows open dependencies.
        If flexErrors.Row > 0 And flexErrors.Row < flexErrors.Rows.Count Then
            ShowDependencies(CInt(flexErrors(flexErrors.Row, ELVConstants.ELVDeleteErrorsVisibleIndexColumn)))
        End If
    End Sub

    Private Sub flexErrors_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles flexErrors.KeyDown
        If e.KeyCode = Keys.Return Then
            If flexErrors.Row > 0 And flexErrors.Row < flexErrors.Rows.Count Then
                ShowDependencies(CInt(flexErrors(flexErrors.Row, ELVConstants.ELVDeleteErrorsVisibleIndexColumn)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' RowNumber is the stored error index, not the grid row.
    ''' </summary>
    Private Sub ShowDependencies(ByVal RowNumber As Integer)
        mTheApp.ShowEntityDependencies(mDeleteErrors.Item(RowNumber).Dependencies)
    End Sub

End Class
