Imports C1.Win.C1FlexGrid
Imports Zallevia.Framework.Application

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl

#Region "Undocumented/Internal APIs"

    Private Sub BeginInPlaceEditOnMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fgMain.MouseDown
        Try
            ' see if the InPlaceEditingButton should be visible:
            ToggleInPlaceEditingButtonVisible(Me.AllowInPlaceEditing, AddressOf HandleInPlaceEditClick)
            ' The pushed state is resynced to the edit mode on every mouse down.
            InPlaceEditingButtonPushed = (InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode)

            ' see if the Preview Pane button should be visible:
            TogglePreviewPaneButtonVisible(Me.AllowTogglePreview, AddressOf ApplyPreviewToggle)

            ' get the column:
            Dim hitInfo As HitTestInfo = fgMain.HitTest(e.X, e.Y)
            ' Stored even when editing does not start.
            _findColumnIndex = hitInfo.Column


            ' Index 0 and below are skipped, so clicks on the first row or column or outside any
            ' cell never start editing.
            If Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode AndAlso Me.AllowInPlaceEditing AndAlso _findColumnIndex > 0 AndAlso hitInfo.Row > 0 Then
                ' see if editing on this type of column is allowed
                ' we need to also check if the row isn't a group row

                ' NOTE: we check the column name rather than index because the index
                ' may have changed since the last time this grid was loaded (this code was reverting changes but then they'd quickly come back)
                Dim thisRow As C1.Win.C1FlexGrid.Row = fgMain.Rows(fgMain.Row)
                If Not (thisRow.IsNode AndAlso thisRow.Node.Level > 0) Then ' level 0 rows are regular rows, greater than 0 are group rows
                    Dim colName As String = fgMain.Cols(fgMain.Col).Name
                    Dim elvColumn As ELVColumn
                    For Each elvColumn In Me.Columns
                        ' Matching is by name, so a column reordered since the grid was loaded
                        ' still resolves. Exit For means StartEditing runs at most once per click.
                        If Equality.Equals(colName, elvColumn.Name) AndAlso elvColumn.AllowInPlaceEdit Then
                            fgMain.StartEditing()
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are published and swallowed so a failure never leaves the mouse handler.
            ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub HandleObjectViewerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuObjectViewer.Click
        ' open the currently selected entity
        DisplayEntityRecord(fgMain.Row, True)
    End Sub

#End Region


End Class
