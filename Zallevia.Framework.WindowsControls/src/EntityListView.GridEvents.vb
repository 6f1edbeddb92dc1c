Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports System.Runtime.InteropServices
Imports C1.Win.C1FlexGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Zallevia.Framework.ZalleviaGenericEntityBase
Imports Zallevia.Framework.ZalleviaGenericEntityBase.Enums
Imports Zallevia.Framework.BusinessLogic.GenericEntity

''' <summary>
''' A high level Zallevia Windows Forms UserControl for displaying and interacting with a list of rows from any Zallevia Entity. 
''' </summary>
Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements Zallevia.Framework.DigitalDashboard.IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent

    'Extended events that pass the double-clicked row to the handler

#Region "Non-event Member Variables"
    ' The load message's panel, the sub-view placeholder text (AddSubViewRows) and the record ID column.
    Private Shared ReadOnly K_ELV_PANEL_STATUS As String = ELVConstants.lMessage
    Private Shared ReadOnly K_ELV_MSG_WAITING As String = StringLookup.Decode("ᒵᓘᓊᓍᓒᓗᓐᒗᒗᒗ")
    Private Const K_ELV_MSG_NORECORDS As String = "K_ELV_MSG_NORECORDS"
    Private Const K_ELV_COL_ID As String = "ID"

    'This obj provides access to our current system user
    'Use this object to retrieve data reader so we can cancel it without receiving Abort Error

#End Region

    ''' <summary>
    ''' Set the visibility and layout of the control toolbar, caption and statusbar.
    ''' </summary>
    ''' <param name="bPauseAllControls"></param>
    ''' <remarks></remarks>
    Private Sub ApplyViewLayout(ByVal bPauseAllControls As Boolean)
        uToolbar.Visible = Me.ShowToolbar
        lblCaption.Visible = Me.ShowCaption
        ' Assigning the property to itself runs its setter again, so whatever the setter applies
        ' is refreshed with this layout.
        Me.InPlaceEditingButtonPushed = Me.InPlaceEditingButtonPushed
        Dim TopELV As EntityListView = GetTopLevelELV()
        If PreviewToggleMode = ELVPreviewToggleMode.AllowPreviewMode Then
            ' The preview toggle is set on the top-level control's toolbar, not on this instance's
            ' toolbar.
            CType(TopELV.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")), StateButtonTool).Checked = True
        Else
            CType(TopELV.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")), StateButtonTool).Checked = False
        End If
        If PreviewToggleMode = ELVPreviewToggleMode.NoPreviewMode OrElse Me.ViewID < 0 Then
            SplitContainer1.Panel2Collapsed = True
        Else
            ' The preview pane opens only when the selection starts on a data row (below the
            ' header row 0); otherwise it stays collapsed.
            If fgMain.Selection.r1 > 0 Then
                SplitContainer1.Panel2Collapsed = False
            Else
                SplitContainer1.Panel2Collapsed = True
            End If
        End If
        If Not (ShowToolbar Or ShowCaption) Then
            fgMain.Location = New Point(fgMain.Location.X, 0)
        ElseIf ShowToolbar And Not ShowCaption Then
            fgMain.Location = New Point(0, 0)
        Else
            lblCaption.Location = New Point(0, 0)
            fgMain.Location = New Point(0, 25)
        End If
        sBar.Visible = ShowStatusBar
        If Not (ShowStatusBar) Then
            ' The grid height fills Panel1 below the grid's top. For example, a 400-pixel panel
            ' with the grid at Y=25 gives 375.
            fgMain.Size = New System.Drawing.Size(fgMain.Width, SplitContainer1.Panel1.Height - fgMain.Location.Y)
        Else
            fgMain.Size = New System.Drawing.Size(fgMain.Width, SplitContainer1.Panel1.Height - fgMain.Location.Y)
        End If

        If bPauseAllControls Then
            uToolbar.Enabled = False
            sBar.Enabled = False
            fgMain.Enabled = False
        Else
            uToolbar.Enabled = True
            sBar.Enabled = True
            sBar.Refresh()
            fgMain.Enabled = True
            ' Unpausing also hides the waiting panel and clears the status text left by a load or
            ' cancel.
            Me.pnlWaiting.Visible = False
            If sBar.Visible Then
                Call SetStatusPanelText(K_ELV_PANEL_STATUS, "")
            End If
        End If

    End Sub

    Private ReadOnly Property GetDataAction() As DataAction
        Get
            ' Created on first use and reused after that.
            If _dataAction Is Nothing Then _dataAction = New DataAction(_userCredentials)
            Return _dataAction
        End Get
    End Property

    Private ReadOnly Property GetRetrieveData(Optional ByVal bReset As Boolean = False) As AsyncRetrieveData
        Get
            ' Passing bReset always produces a new instance. A reader still executing is cancelled
            ' first so it returns nothing into the new load.
            If _asyncRetrieveData Is Nothing OrElse bReset Then
                'If the reader is still executing, cancel it and reset it so that we can get a
                'new instance for the new data
                If (Not _asyncRetrieveData Is Nothing) AndAlso _asyncRetrieveData.StillExecuting Then
                    'This will dispose the instance of the Reader
                    _asyncRetrieveData.CancelGetDataReader()
                    Me._asyncRetrieveData = Nothing
                End If
                _asyncRetrieveData = New AsyncRetrieveData(_userCredentials)
            End If
            Return _asyncRetrieveData
        End Get
    End Property

    Private Sub UpdateWaitingElapsed(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrWaiting.Tick
        ' Ticks are 100-nanosecond units, so 5000000 is half a second. The waiting panel stays
        ' hidden for loads that finish sooner than that.
        If (System.DateTime.Now.Ticks - _loadStartTicks) > 5000000 Then
            If Not Me.pnlWaiting.Visible Then
                Me.pnlWaiting.Visible = True
            End If
            Me.pnlWaiting.BringToFront()
            ' Dividing by 10000000 gives seconds. For example, 25000000 elapsed ticks shows as
            ' "2.5".
            Me.txtElapsed.Text = Format((System.DateTime.Now.Ticks - _loadStartTicks) / 10000000, "#0.0")
            Me.txtElapsed.Refresh()
            'turnover message loop
            Threading.Thread.Sleep(0)
        End If

    End Sub

    Private Sub CancelLoading(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            _cancelRequested = True
            cmdCancel.Enabled = False
            lblWaiting.Text = CultureUtility.GetCultureLocal("G_ELV_WAITFORDATA_CANCELING", "Canceling... Please wait...", UserCredentials).Trim
            lblWaiting.Refresh()
            If sBar.Visible Then
                Call SetStatusPanelText(K_ELV_PANEL_STATUS, CultureUtility.GetCultureLocal("G_ELV_WAITFORDATA_CANCELING", "Canceling... Please wait...", UserCredentials))
            End If
            If GetRetrieveData().StillExecuting OrElse
                GetRetrieveData().InProcess Then
                'Cancel this request so that nothing will be returned and we won't get the Abort error
                If GetRetrieveData().StillExecuting Then
                    GetRetrieveData().CancelGetDataReader()
                Else
                    'still InProcess condition
                    Try
                        If Not (GetRetrieveData().DataReader Is Nothing) Then
                            GetRetrieveData().DataReader.Dispose()
                        End If
                    Catch ex As Exception
                        ExceptionManager.Publish(ex)
                    End Try
                End If
                ' Clearing the field makes the next GetRetrieveData call build a new instance
                ' instead of reusing the cancelled one.
                _asyncRetrieveData = Nothing
                'remove the Waiting... row
                fgMain.Rows.RemoveRange(1, fgMain.Rows.Count - 1)
                fgMain.Redraw = True
                Call SetStatusPanelText(K_ELV_PANEL_STATUS, CultureUtility.GetCultureLocal("G_ELV_WAITFORDATA_CANCELEDABORT", "Canceled... Using toolbar will abort in process action...", UserCredentials).Trim)
                With sBar.Panels
                    .Item("MessageStatus").Visible = False
                    .Item("MessagePending").Visible = False
                    .Item("MessageAlert").Visible = False
                    .Item("MessageNews").Visible = False
                    .Item("MessageHeadline").Visible = False
                    .Item("MessageAdvertise").Visible = False
                    Call SetStatusPanelText("MessageAdvertise", "")
                End With
            End If
        Finally
            ' This runs even if cancelling throws, so the timer stops and the toolbar, grid and
            ' Cancel button are usable again.
            tmrWaiting.Stop()
            ApplyViewLayout(False)
            cmdCancel.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub SyncWaitingPanelSize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.pnlWaiting.Size = Me.Size
    End Sub

    Private Sub ClearCellOnKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fgMain.KeyUp
        Dim lrow As Integer
        Dim lCol As Integer

        lrow = Me.fgMain.Row
        lCol = Me.fgMain.Col
        ' Backspace clears any column, but Delete clears only date columns.
        If e.KeyCode = Keys.Back Or (e.KeyCode = Keys.Delete AndAlso _
            Me.fgMain.Cols(lCol).DataType.ToString = "System.DateTime") Then

            If Me._valueBeforeEdit = Nothing Then
                Me._valueBeforeEdit = DateSerial(1900, 1, 1).ToString
            End If

            Me.fgMain.Rows(lrow).Item(lCol) = Nothing
            e.Handled = True
            Dim args As New C1.Win.C1FlexGrid.RowColEventArgs(lrow, lCol)
            ' The cleared cell goes through AddPendingCellChange so it is recorded like any other
            ' edit.
            AddPendingCellChange(sender, args)
        End If
    End Sub

    Private Sub PaintRegisteredItems(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles fgMain.Paint
        Try
            Dim dec As GridInnerListHost
            For Each dec In Me._paintItems
                ' Each grid paint moves hosted inner lists to their rows' current bounds, so they
                ' follow scrolling and resizing.
                dec.SyncBoundsToRow()
            Next
        Catch ex As Exception
            ' Errors are published, not thrown, so one failing item does not break grid painting.
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub HandleGridMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fgMain.MouseUp

        ' The first mouse-up after a row resize is consumed and does nothing else; the flag is cleared
        ' so the next click is handled normally.
        If Me._ignoreNextMouseUp Then
            Me._ignoreNextMouseUp = False
            Exit Sub
        End If

        'row col 0,0 corresponds to top left visible columns.

        Dim hitInfo As HitTestInfo

        Dim LeadingRow As C1.Win.C1FlexGrid.Row
        With Me.fgMain
            hitInfo = .HitTest(e.X, e.Y)

            ' Records whether this mouse-up landed on a data row. HandleDoubleClick requires it
            ' before opening the record form.
            Me._lastClickOnDataRow = hitInfo.Row > 0

            ' In column 0 of a data row, a click toggles the sub-view node. "=" marks an expanded
            ' row and "-" a collapsed one, and MouseMove reads these glyphs.
            If hitInfo.Column = 0 AndAlso hitInfo.Row > 0 AndAlso Me.HasSubViews() Then
                Dim clickedRow As C1.Win.C1FlexGrid.Row = .Rows(.MouseRow)
                If clickedRow.Node.Expanded AndAlso clickedRow.Node.Children > 0 Then
                    clickedRow.Node.Expanded = False
                    clickedRow.Item(0) = "-"
                    .SetCellImage(clickedRow.Index, 0, Me.imgELV.Images("GROUP_PLUS"))
                    ' Stored so the next mouse move can restore this row's glyph.
                    Me._expandedRowIndex = clickedRow.Index
                ElseIf (clickedRow.Node.Children > 0) Then
                    Dim firstrow As C1.Win.C1FlexGrid.Row = .Rows(clickedRow.Index + 1)
                    ' The first child of a node that has never been expanded is a waiting
                    ' placeholder. It is filled on first expansion.
                    If CType(firstrow(1), String) = K_ELV_MSG_WAITING Then
                        Me.AddSubViewRow(firstrow)
                    End If
                    clickedRow.Node.Expanded = True
                    clickedRow.Item(0) = "="
                    .SetCellImage(clickedRow.Index, 0, Me.imgELV.Images("GROUP_MINUS"))
                ElseIf clickedRow.Node.Expanded AndAlso clickedRow.Node.Children = 0 AndAlso clickedRow.Item(1) IsNot Nothing AndAlso clickedRow.Item(1).ToString = K_ELV_MSG_NORECORDS Then
                    .SetCellImage(clickedRow.Index, 0, Nothing)
                    ' Clicking a no-records row collapses the node row directly above it.
                    Dim parentRow As C1.Win.C1FlexGrid.Row = Me.fgMain.Rows(clickedRow.Index - 1)
                    parentRow.Node.Expanded = False
                    parentRow.Item(0) = "-"
                    Me.fgMain.SetCellImage(parentRow.Index, 0, Me.imgELV.Images("GROUP_PLUS"))
                    Me._expandedRowIndex = parentRow.Index
                Else
                    ' A top-level row with no children gets its sub-view rows built on first
                    ' click.
                    If Not Me._isAddingSubViewRows AndAlso clickedRow.Node.Level = 0 AndAlso clickedRow.Node.Children = 0 Then
                        'At this point, the current row has no child rows. 
                        Me.AddSubViewRows(clickedRow)
                        ' With exactly one sub-view, its row is expanded at once and its
                        ' placeholder is loaded, saving a second click.
                        If Me.SubViews.Count = 1 Then
                            clickedRow = .Rows(clickedRow.Index + 1)
                            LeadingRow = .Rows(clickedRow.Index + 1)
                            If CType(LeadingRow(1), String) = K_ELV_MSG_WAITING Then
                                Me.AddSubViewRow(LeadingRow)
                            End If
                            clickedRow.Node.Expanded = True
                            clickedRow.Item(0) = "="
                            .SetCellImage(clickedRow.Index, 0, Me.imgELV.Images("GROUP_MINUS"))
                        End If
                    End If
                End If
            End If
        End With

        Try
            Dim liCol As Integer
            Dim liRow As Integer

            liCol = hitInfo.Column
            liRow = hitInfo.Row

            'Process cell specific clicks here
            If liCol > 0 AndAlso liRow > 0 Then
                ' Only non-empty cells in ReadOnlyWithClick columns respond to clicks. MouseMove
                ' uses the same test for the hand cursor.
                If (fgMain.Cols(liCol).Style Is Nothing) = False AndAlso _
                    fgMain.Cols(liCol).Style.Name = "ReadOnlyWithClick" AndAlso _
                    CStr(fgMain.Rows(liRow).Item(liCol)) <> vbNullString Then

                    Dim VF As ViewField

                    'Get the ViewField Object - stored in the Column's UserData
                    Dim ELVC As ELVColumn = CType(fgMain.Cols(liCol).UserData, ELVColumn)
                    If Not ELVC Is Nothing AndAlso Not ELVC.ViewField Is Nothing Then
                        VF = ELVC.ViewField
                        ' The cursor cell's UserData holds what ProcessClick returned. The first
                        ' click passes the record ID with False. Later clicks pass that stored
                        ' value back with True, and only while it is above zero.
                        If fgMain.CursorCell.StyleNew.UserData Is Nothing Then
                            'Item not yet clicked.
                            fgMain.CursorCell.StyleNew.UserData = VF.ProcessClick(GetDataAction, CLng(fgMain.Rows(liRow).Item(K_ELV_COL_ID)), False)

                        ElseIf CLng(fgMain.CursorCell.StyleNew.UserData) > 0 Then
                            'Item is already clicked, must be clicked again.
                            fgMain.CursorCell.StyleNew.UserData = VF.ProcessClick(GetDataAction, CLng(fgMain.CursorCell.StyleNew.UserData), True)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try


    End Sub

    Private Sub CancelInvalidCollapse(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgMain.BeforeCollapse
        ' Collapse requests for negative rows are refused except while sub-view rows are being added.
        If Not Me._isAddingSubViewRows AndAlso e.Row < 0 Then
            e.Cancel = True
        End If
    End Sub

    Private Sub HandleGridMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fgMain.MouseMove
        Dim el As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        Dim liRow As Integer
        Dim liCol As Integer
        Dim ok As Boolean

        Try
            liRow = el.MouseRow
            liCol = el.MouseCol
            If Me.HasSubViews() Then
                'TreeView Support Code
                If Not (liRow = Me._lastMouseRow AndAlso liCol = Me._lastMouseCol) Then
                    If liRow >= 0 And _
                        liRow < el.Rows.Count Then
                        'Reset the previous collapsed row
                        If Me._expandedRowIndex > 0 AndAlso Me._expandedRowIndex < el.Rows.Count Then
                            ' Restores the row highlighted on the previous move: expanded rows
                            ' keep a light minus image, all others lose their glyph and image.
                            If Convert.ToString(el.Item(Me._expandedRowIndex, 0)) = "=" Then
                                el.SetCellImage(Me._expandedRowIndex, 0, Me.imgELV.Images("GROUP_MINUS_LIGHT"))
                            Else
                                el.Item(Me._expandedRowIndex, 0) = ""
                                el.SetCellImage(Me._expandedRowIndex, 0, Nothing)
                            End If
                            Me._expandedRowIndex = -1
                        End If

                        If liCol = 0 AndAlso liRow > 0 Then
                            'Current Row is a Node row (can be collapsed) or is the 1st level child one's related subview table row(s)
                            If el.Rows(liRow).Node.Level > 1 OrElse
                                (el.Rows(liRow).Node.Expanded AndAlso el.Rows(liRow).Node.Children > 0 AndAlso Convert.ToString(el.Item(liRow, liCol)) = "=") Then
                                el.SetCellImage(liRow, 0, Me.imgELV.Images("GROUP_MINUS"))
                            ElseIf el.Rows(liRow).Node.Expanded AndAlso el.Rows(liRow).Node.Children > 0 Then
                                el.Item(liRow, liCol) = "="
                                el.SetCellImage(liRow, 0, Me.imgELV.Images("GROUP_MINUS"))
                            Else
                                el.Item(liRow, 0) = "-"
                                el.SetCellImage(liRow, 0, Me.imgELV.Images("GROUP_PLUS"))
                            End If
                            Me._expandedRowIndex = liRow
                        End If
                    End If
                    Me._lastMouseRow = liRow
                    Me._lastMouseCol = liCol
                End If
            End If

            If liCol > 0 AndAlso liRow > 0 Then
                If (fgMain.Cols(liCol).Style Is Nothing) = False AndAlso _
                    fgMain.Cols(liCol).Style.Name = "ReadOnlyWithClick" AndAlso _
                    CStr(fgMain.Rows(liRow).Item(liCol)) <> vbNullString Then

                    ok = True
                End If
            End If

            If ok Then
                'Show Hand
                Me.Cursor = Cursors.Hand
            Else
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Raises the extended and the plain double click events, and displays the record form
    ''' unless a subscriber cancels it.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub HandleDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles fgMain.DoubleClick
        Dim bCancel As Boolean = False
        'Listener classes can cancel this post.
        If Me.fgMain.Row > 0 Then
            Dim Cancel As New ELVCancelEventArgs(Me.fgMain.Rows(Me.fgMain.Row))
            RaiseEvent BeforeDoubleClickEx(sender, Cancel)
            ' Cancelling the extended event suppresses the plain events and the record form as
            ' well.
            If Not Cancel.Cancel Then
                ' Rows styled ReadOnlyWithClick (any case) skip the plain events and the record
                ' form. So does a row whose style has no name.
                If ((Me.fgMain.Rows(Me.fgMain.Row).Style Is Nothing) = True OrElse (Me.fgMain.Rows(Me.fgMain.Row).Style.Name Is Nothing = False AndAlso Me.fgMain.Rows(Me.fgMain.Row).Style.Name.ToUpper <> "READONLYWITHCLICK")) Then
                    RaiseEvent BeforeDoubleClick(bCancel)
                    If Not bCancel Then
                        'on readonly grid always display the record form
                        If Me._entityPermissions.Read = EntityPermissionType.ReadPermission AndAlso Me._allowOpenRecord AndAlso Me.InPlaceEditMode = ELVInPlaceEditMode.NoEditMode _
                            AndAlso Me._lastClickOnDataRow Then
                            Me.DisplayEntityRecord(Me.fgMain.Row, False)
                        End If
                        ' The after events are raised even when the conditions above keep the
                        ' record form from opening.
                        RaiseEvent AfterDoubleClick()
                        Dim args As New ELVEventArgs(Me.fgMain.Rows(Me.fgMain.Row))
                        RaiseEvent AfterDoubleClickEx(sender, args)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Displays the record form for the record at the grid's current row.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DisplayEntityRecord()
        Me.DisplayEntityRecord(Me.fgMain.Row, False)
    End Sub

    ''' <summary>
    ''' Will display the record form for the record at the grid's current row, initiated from the context menu.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub HandleDisplayRecordClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        Me.DisplayEntityRecord(Me.fgMain.Row, False)
    End Sub

    ''' <summary>
    ''' Displays a new record form, initiated from the context menu.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub HandleNewRecordClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        Me.DisplayNewEntityRecord()
    End Sub
End Class
