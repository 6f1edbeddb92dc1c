' Connects the grid's toolbar and status bar to the list view's actions, and keeps a lookup of
' column widths and sequences. A toolbar click first goes through the cancelable
' BeforeUltraToolbarButtonClick event. It is then dispatched by tool key, either to a built-in
' routine or to a replacement delegate registered for the top-level list view, and ends with
' AfterUltraToolbarButtonClick. Status-bar clicks move CurrentPage within 1..TotalPages and
' rewrite the page panel. LoadColumnInfo rebuilds _columnInfo from the view definition and runs
' again after the view dialog is accepted.
Imports Zallevia.Configuration.Business
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DigitalDashboard
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.Web.Configuration
Imports Infragistics.Win
Imports Zallevia.Framework.WindowsControls.ViewSpecificUserSettings
Imports Zallevia.Framework.Metadata
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Shared
Imports Zallevia.Framework.Utility

Partial Public Class EntityListView
    Inherits UserControl
    Implements IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent

#Region "Toolbar and Context menu Implementation"

    ''' <summary>
    ''' No exception leaves this event handler. FileNotFoundException and TypeLoadException are
    ''' published and shown with their own localized messages, and anything else goes through
    ''' PublishAndDisplayException.
    ''' </summary>
    Private Sub HandleToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles uToolbar.ToolClick
        Try
            'see if someone wants to cancel this
            Dim cancel As Boolean = False
            ' cancel is checked once the event returns; when it is True, neither the tool's action
            ' nor AfterUltraToolbarButtonClick runs.
            RaiseEvent BeforeUltraToolbarButtonClick(cancel, e.Tool)

            ' A click that carries no tool is ignored in the same way as a cancelled one.
            If Not cancel AndAlso Not e.Tool Is Nothing Then

                Select Case e.Tool.Key
                    Case StringLookup.Decode("ᒷᓎᓠ")
                        ' The override dictionaries are keyed by the list view from
                        ' GetTopLevelELV, so a nested list view uses the action registered on its
                        ' top-level view. With no entry for that view, the built-in routine runs
                        ' instead.
                        Dim topLevelEntityListView As EntityListView = GetTopLevelELV()
                        If _newRecordActions.ContainsKey(topLevelEntityListView) = False Then
                            DisplayNewEntityRecord()
                        Else
                            _newRecordActions(topLevelEntityListView).Invoke()
                        End If
                    Case StringLookup.Decode("ᒸᓙᓎᓗ")
                        Dim topLevelEntityListView As EntityListView = GetTopLevelELV()
                        ' Same lookup as for new records, using the open-record overrides.
                        If _openRecordActions.ContainsKey(topLevelEntityListView) = False Then
                            DisplayCurrentRecord()
                        Else
                            _openRecordActions(topLevelEntityListView).Invoke()
                        End If
                    Case StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ")
                        Dim topLevelEntityListView As EntityListView = GetTopLevelELV()
                        ' Same lookup again, using the delete overrides.
                        If _deleteRecordsActions.ContainsKey(topLevelEntityListView) = False Then
                            DeleteSelectedRecords()
                        Else
                            _deleteRecordsActions(topLevelEntityListView).Invoke()
                        End If
                    Case StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ")
                        ' The delegate receives the button's Checked state as it stands, while the
                        ' built-in handler receives its negation.
                        If Me._clickInPlaceEditDelegate IsNot Nothing Then
                            Me._clickInPlaceEditDelegate.Invoke(CType(Me.uToolbar.Tools(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ")), StateButtonTool).Checked)
                        Else
                            Me.HandleInPlaceEditClick(Not CType(Me.uToolbar.Tools(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ")), StateButtonTool).Checked)
                        End If
                        ' The state read after the handler decides the follow-up: when checked,
                        ' subtotals are refreshed; otherwise grouping is reapplied.
                        If CType(Me.uToolbar.Tools(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ")), StateButtonTool).Checked Then
                            Me.RefreshSubtotals()
                        Else
                            Me.ApplyGrouping()
                        End If

                    Case StringLookup.Decode("ᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ")
                        Try
                            ' Paired with OnEnableAutoRefresh in the Finally block, so auto
                            ' refresh comes back even when ViewID is not positive or the dialog
                            ' throws.
                            OnDisableAutoRefresh(EventArgs.Empty)

                            'disable autorefresh so the grid doesn't refresh
                            If Me.ViewID > 0 Then
                                ' viewEntity is passed to the dialog, which may fill it. If it comes
                                ' back Nothing, the caption falls back to this control's
                                ' Caption.
                                Dim viewEntity As ZalleviaGenericEntityBase = Nothing

                                ' update the user-level settings for this view so that we don't 
                                ' get a prompt to create them when saving the view.
                                Me.UpdateUserSettings()
                                ' Everything below runs only when the dialog returns OK; any other
                                ' result leaves the grid as it was.
                                If Me._zalleviaApplication.DisplayViewRecordDialog(Me.ViewID, viewEntity, Me.ParentForm) = DialogResult.OK Then
                                    Dim viewNode As NodeInfo = New NodeInfo(NodeType.View, Me.ViewID)
                                    viewNode.Loaded = True

                                    Dim entityCaption As String
                                    If viewEntity IsNot Nothing Then
                                        ' The caption comes from a single field of the entity the
                                        ' dialog returned, converted with ToString.
                                        entityCaption = viewEntity.GetValue(StringLookup.Decode("ᒷᓊᓖᓎ")).ToString()
                                    Else
                                        entityCaption = Me.Caption
                                    End If

                                    ' Listeners get the view's node, marked loaded, together with
                                    ' the caption chosen above.
                                    RaiseEvent NodeChanged(viewNode, entityCaption)

                                    RaiseEvent ViewModified()

                                    ' The setting key joins a fixed prefix, the SQL login, a
                                    ' separator and ViewID. The default string passed here is the
                                    ' same one compared on the next line, so a user with no stored
                                    ' value gets auto-resized columns.
                                    Dim sSetting As String = Me._zalleviaApplication.GetUserValue(-1, -1, _
                                        StringLookup.Decode("ᒪᒾᒽᒸᒻᒮᒼᒲᓃᒮᒿᒲᒮᓀᓈ") & UserCredentials.SQLLogin.ToString() & StringLookup.Decode("ᓈ") & ViewID, StringLookup.Decode("ᒽᒻᒾᒮ"))
                                    If sSetting = StringLookup.Decode("ᒽᒻᒾᒮ") Then
                                        _autoResizeColumns = True
                                    Else
                                        _autoResizeColumns = False
                                    End If
                                    ' SettingsOnly is False here, so the column lookup is rebuilt
                                    ' from the full view definition that was just saved.
                                    Me.LoadColumnInfo(False)

                                    ' need to force a refresh here because the call above
                                    ' will stop the refresh.
                                    Me.Refresh(True)
                                End If
                            End If
                        Finally
                            OnEnableAutoRefresh(EventArgs.Empty)
                        End Try

                    Case StringLookup.Decode("ᒱᓒᓎᓛᓊᓛᓌᓑᓢᒬᓕᓘᓜᓎ")
                        ' The remaining fixed keys each map straight to one routine with no extra
                        ' state.
                        CollapseExpandedNodes()
                    Case StringLookup.Decode("ᒻᓎᓙᓘᓛᓝ")
                        ShowReportWizard()
                    Case StringLookup.Decode("ᒯᓒᓗᓍ")
                        ' The find dialog is scoped to this control's EntityName and owned by its
                        ' parent form.
                        _zalleviaApplication.DisplayFindItems(Me.EntityName, Me.ParentForm)
                    Case StringLookup.Decode("ᒪᓍᓍᒽᓘᒵᓒᓜᓝ")
                        ' AddSelectedToList is an event-style handler, so Nothing is passed for
                        ' both sender and arguments.
                        AddSelectedToList(Nothing, Nothing)
                    Case StringLookup.Decode("ᒮᓡᓌᓎᓕ")
                        ExportRecords()
                    Case StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ")
                        ShowMessages()

                    Case StringLookup.Decode("ᒻᓎᓏᓛᓎᓜᓑ")
                        ' Clearing _initialized before Refresh(False) makes the refresh run
                        ' against a control marked as not initialized.
                        Me._initialized = False
                        Me.Refresh(False)

                    Case StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")
                        ' Unlike in-place edit, both the delegate and the built-in path receive
                        ' the button's Checked state unchanged.
                        If Me._clickTogglePreviewPane IsNot Nothing Then
                            Me._clickTogglePreviewPane.Invoke(CType(Me.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")), StateButtonTool).Checked)
                        Else
                            Me.ApplyPreviewToggle(CType(Me.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")), StateButtonTool).Checked)
                        End If

                    Case StringLookup.Decode("ᒼᓊᓟᓎ")
                        Me.SaveFormTemplate()

                    Case StringLookup.Decode("ᒶᓊᓗᓊᓐᓎᒪᓕᓎᓛᓝᓜ")
                        ShowAlertManager()

                    Case Else
                        ' Keys matching no fixed case are routed by substring: two markers send
                        ' the tool to ExecuteActionItem and a third to ExecuteWizardItem. The
                        ' action path uses CType, so a Tag that is not a ListItem throws and is
                        ' reported by the generic handler. The wizard path uses TryCast and passes
                        ' Nothing instead. A key with none of the markers does nothing.
                        If e.Tool.Key.IndexOf(StringLookup.Decode("ᒬᒾᒼᒽᒸᒶᒬᒶᒭᓈᒪᒬᒽᒲᒸᒷ")) >= 0 OrElse e.Tool.Key.IndexOf(StringLookup.Decode("ᒬᒾᒼᒽᒸᒶᒬᒶᒭᓈᒮᒫᒸ")) >= 0 Then
                            Me.ExecuteActionItem(CType(e.Tool.SharedProps.Tag, ListItem))
                        ElseIf e.Tool.Key.IndexOf(StringLookup.Decode("ᒬᒾᒼᒽᒸᒶᒬᒶᒭᓈᒰᒮᒷᒮᒻᒲᒬᓀᒲᓃᒪᒻᒭ")) >= 0 Then
                            Me.ExecuteWizardItem(TryCast(e.Tool.SharedProps.Tag, ListItem))
                        End If

                End Select
                ' Raised only after a dispatch that was not cancelled and had a tool, including
                ' keys that matched nothing.
                RaiseEvent AfterUltraToolbarButtonClick(e.Tool)
            End If
        Catch ex As System.IO.FileNotFoundException
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            ' Each message call passes a resource key and the default text to show when no
            ' localized text is found.
            ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓝᓜᓝᓛᒶᓊᓒᓗᓈᒲᓝᓎᓖᒬᓕᓒᓌᓔᓎᓍᒗᒻᓎᓏᓛᓎᓗᓌᓎᒹᓊᓝᓑ"), StringLookup.Decode("ᒹᓕᓎᓊᓜᓎᒉᓟᓎᓛᓒᓏᓢᒉᓝᓑᓊᓝᒉᓝᓑᓎᒉᓊᓜᓜᓎᓖᓋᓕᓢᒉᓒᓜᒉᓕᓘᓌᓊᓝᓎᓍᒉᓒᓗᒉᓝᓑᓎᒉᓛᓎᓏᓎᓛᓎᓗᓌᓎᒉᓙᓊᓝᓑᒗ"), Me.UserCredentials, MsgBoxStyle.OkOnly, ExceptionManager.MessageBoxCaption(Me), StringLookup.Decode(""), Nothing)
        Catch ex As System.TypeLoadException
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓝᓜᓝᓛᒶᓊᓒᓗᓈᒲᓝᓎᓖᒬᓕᓒᓌᓔᓎᓍᒗᒻᓎᓏᓛᓎᓗᓌᓎᒹᓊᓝᓑᒪᓗᓍᒷᓊᓖᓎ"), StringLookup.Decode("ᒹᓕᓎᓊᓜᓎᒉᓟᓎᓛᓒᓏᓢᒉᓝᓑᓊᓝᒉᓝᓑᓎᒉᓊᓜᓜᓎᓖᓋᓕᓢᒉᓒᓜᒉᓕᓘᓌᓊᓝᓎᓍᒉᓒᓗᒉᓝᓑᓎᒉᓛᓎᓏᓎᓛᓎᓗᓌᓎᒉᓙᓊᓝᓑᒉᓊᓗᓍᒉᓢᓘᓞᒉᓊᓛᓎᒉᓌᓊᓕᓕᓒᓗᓐᒉᓝᓑᓎᒉᓙᓛᓘᓙᓎᓛᒉᓝᓢᓙᓎᒉᓗᓊᓖᓎᒗ"), Me.UserCredentials, MsgBoxStyle.OkOnly, ExceptionManager.MessageBoxCaption(Me), StringLookup.Decode(""), Nothing)
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.PublishAndDisplayException(Me, ex, Nothing, Me._userCredentials)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the pointer one pixel diagonally: down-right for an even count and up-left for an odd
    ''' one. From page 4, Back nudges by +1,+1; the next Back, from page 3, nudges by -1,-1, so the
    ''' two moves cancel out.
    ''' </summary>
    Private Sub NudgeCursor(ByVal nClickCount As Integer)

        If (nClickCount Mod 2 = 0) Then

            System.Windows.Forms.Cursor.Position = New Point(System.Windows.Forms.Control.MousePosition.X + 1, System.Windows.Forms.Control.MousePosition.Y + 1)

        Else

            System.Windows.Forms.Cursor.Position = New Point(System.Windows.Forms.Control.MousePosition.X - 1, System.Windows.Forms.Control.MousePosition.Y - 1)

        End If

    End Sub

    ''' <summary>
    ''' Handles the paging buttons of the status bar
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub HandleStatusPanelClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinStatusBar.PanelEventArgs) Handles sBar.ButtonClick

        ' The page before the click supplies both the bounds checks and the parity used by
        ' NudgeCursor.
        Dim oldPageNumber As Integer = Me.CurrentPage

        Select Case e.Panel.Key
            Case StringLookup.Decode("ᒯᓒᓛᓜᓝ")
                Me.CurrentPage = 1
            Case StringLookup.Decode("ᒫᓊᓌᓔ")
                ' On page 1 the page stays the same, but the cursor is still nudged.
                If oldPageNumber > 1 Then
                    Me.CurrentPage = oldPageNumber - 1
                End If

                NudgeCursor(oldPageNumber)
            Case StringLookup.Decode("ᒷᓎᓡᓝ")
                ' On the last page the page stays the same, but the cursor is still nudged.
                If oldPageNumber < TotalPages Then
                    Me.CurrentPage = oldPageNumber + 1
                End If

                NudgeCursor(oldPageNumber)
            Case StringLookup.Decode("ᒵᓊᓜᓝ")
                Me.CurrentPage = TotalPages
            Case StringLookup.Decode("ᒬᓞᓛᓛᓎᓗᓝᒹᓊᓐᓎ")

                Dim msgInput As String
                Dim defaultInput As String
                Dim nPage As Integer
                Dim userInput As String
                Dim msgBoxCaption As String

                ' The prompt is formatted with TotalPages as its argument. Each GetCultureLocal
                ' call takes a resource key, a default text and the user's credentials.
                msgInput = String.Format(Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓜᒫᓊᓛᓈᒹᓊᓗᓎᓕᒬᓕᓒᓌᓔᒗᒽᓘᓝᓊᓕᒹᓊᓐᓎᓜ"), StringLookup.Decode("ᒮᓗᓝᓎᓛᒉᓝᓑᓎᒉᓙᓊᓐᓎᒉᓗᓞᓖᓋᓎᓛᒉᓝᓘᒉᓍᓒᓜᓙᓕᓊᓢᒗᒉᒉᒪᒉᓗᓞᓖᓋᓎᓛᒉᓋᓎᓝᓠᓎᓎᓗᒉᒚᒉᓊᓗᓍᒉᓤᒙᓦᒉᓒᓜᒉᓟᓊᓕᓒᓍᒗ"), UserCredentials), CType(TotalPages, String))
                defaultInput = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓜᒫᓊᓛᓈᒹᓊᓗᓎᓕᒬᓕᓒᓌᓔᒗᒪᓙᓝᓒᓏᓢᒮᒵᒿ"), StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒉᒮᒵᒿᒣᒉᒼᓠᓒᓝᓌᓑᒉᓝᓘᒉᒹᓊᓐᓎ"), UserCredentials)
                userInput = ZalleviaMessageBox.ShowInputBox(Me._userCredentials, msgInput, defaultInput, "")
                ' msgInput is reused: once the input box closes, it holds the out-of-range
                ' message, also formatted with TotalPages.
                msgInput = String.Format(Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓜᒫᓊᓛᓈᒹᓊᓗᓎᓕᒬᓕᓒᓌᓔᒗᒹᓊᓐᓎᒶᓞᓜᓝᒫᓎᒲᓗᓝᓎᓐᓎᓛ"), StringLookup.Decode("ᒹᓊᓐᓎᒉᓖᓞᓜᓝᒉᓋᓎᒉᓊᓗᒉᓒᓗᓝᓎᓐᓎᓛᒉᓐᓛᓎᓊᓝᓎᓛᒉᓝᓑᓊᓗᒉᒙᒉᓊᓗᓍᒉᓕᓎᓜᓜᒉᓝᓑᓊᓗᒉᓘᓛᒉᓎᓚᓞᓊᓕᒉᓝᓘᒉᓤᒙᓦᒗ"), UserCredentials), CType(TotalPages, String))
                ' An empty reply leaves the page unchanged, and the panel is simply rewritten
                ' below.
                If userInput.Length > 0 Then
                    msgBoxCaption = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓜᒫᓊᓛᓈᒹᓊᓗᓎᓕᒬᓕᓒᓌᓔᒗᒪᓙᓝᓒᓏᓢᒮᒵᒿᒼᓠᓒᓝᓌᓑ"), StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒉᒮᒵᒿᒉᒖᒉᒼᓠᓒᓝᓌᓑᒉᓝᓘᒉᒹᓊᓐᓎ"), UserCredentials)
                    ' Input is rejected before CInt when it is not numeric or its magnitude is
                    ' beyond Integer.MaxValue, so the conversion cannot overflow. For example,
                    ' "3000000000" is refused, while "2.6" passes and CInt rounds it to 3.
                    If Not IsNumeric(userInput) OrElse Math.Abs(CDbl(userInput)) > Integer.MaxValue Then
                        ZalleviaMessageBox.ShowMsgBox(msgInput, MsgBoxStyle.Exclamation, msgBoxCaption)
                    Else
                        nPage = CInt(userInput)
                        'check that userInput is a real page #
                        If nPage <= 0 Or nPage > TotalPages Then
                            ZalleviaMessageBox.ShowMsgBox(msgInput, MsgBoxStyle.Exclamation, msgBoxCaption)
                        ElseIf nPage <> Me.CurrentPage Then
                            Me.CurrentPage = nPage
                        End If
                    End If
                End If
        End Select

        ' Runs for any panel key, including unrecognized ones, so the page panel shows CurrentPage
        ' after every click.
        Me.SetStatusPanelText(StringLookup.Decode("ᒬᓞᓛᓛᓎᓗᓝᒹᓊᓐᓎ"), CurrentPage.ToString())
    End Sub


    ''' <summary>
    ''' Stores the settings of the view's columns in a hash table so that
    ''' they can be accessed quickly.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadColumnInfo(Optional ByVal SettingsOnly As Boolean = False)
        ' The view is fetched with SettingsOnly passed through. Its ViewFields count sizes the
        ' hashtable, which ends up holding one more entry than that for the key column.
        Dim Fields As Zallevia.Framework.Application.ViewFields = Me._zalleviaApplication.View(Me._viewId, SettingsOnly).ViewFields

        Me._columnInfo = New System.Collections.Hashtable(Fields.Count)

        Dim colState As ColumnState = Nothing

        'first, set the key column's width
        colState.Width = Me.fgMain.Cols(0).Width
        colState.Sequence = 0
        ' The key column goes in first, under a fixed key, with grid column 0's current width and
        ' sequence 0.
        Me._columnInfo.Add(StringLookup.Decode("ᒯᓒᓡᓎᓍᒉᒬᓘᓕᓞᓖᓗ"), colState)
        Dim nFieldIndex As Integer = 0
        Dim FieldName As String
        Dim viewField As ViewField

        ' Adds one entry per view field, keyed by its trimmed FieldName. Hashtable.Add throws
        ' ArgumentException on a duplicate, including two names that match after trimming or a
        ' field named like the key column's entry.
        While nFieldIndex < Fields.Count
            viewField = Fields(nFieldIndex)

            colState = New ColumnState()
            ' In each entry, Width stores the field's width and Sequence stores its sequence.
            colState.Width = viewField.Width
            colState.Sequence = viewField.Sequence


            FieldName = viewField.FieldName.Trim
            Me._columnInfo.Add(FieldName, colState)
            ' Clearing viewField has no effect on the loop, since the next pass reassigns it
            ' before use.
            viewField = Nothing
            nFieldIndex = nFieldIndex + 1
        End While


    End Sub

#End Region

#Region "IZalleviaViewExecuteNonUI Implementation"

#End Region

End Class
