' Runs the list view's message, alert, action and wizard commands against the current view and
' selection, and supplies toolbar icons and a pipe-joined list of grid record IDs. The message and
' alert paths turn auto-refresh off through OnDisableAutoRefresh and turn it back on in a Finally
' block. The message, action and wizard handlers first load any named repository object. Each then
' creates its handler by assembly and class name through InstanceCreator and passes it the
' application, IDs and selected records. The action and wizard handlers write the current view SQL
' into the shared application command parameters before they run, so the handler acts on the
' filtered data set.
Imports System.IO
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic.Alerts
Imports Zallevia.Framework.Messaging
Imports Zallevia.Framework.Messaging.Enumerations

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl

#Region "Private Members"
#End Region

    ''' <summary>
    ''' Opens the configured message GUI, passing it either _viewSql as it is or a view text rebuilt
    ''' from it, plus the selected IDs. ShowMessageSources decides whether the dialog appears at
    ''' all.
    ''' </summary>
    Private Sub ShowMessages()
        Dim dtData As DataTable
        Dim blnInToken As Boolean
        Dim intOpenParens As Integer
        Dim intKeywordPos As Integer, strFilter As String = ""
        Dim intOrderBy As Integer
        Dim strTemp As String = ""
        Dim strView As String

        strView = ""

        Try
            ' Auto-refresh stays off while the dialog runs. The Finally block turns it back on for
            ' every exit path, including the Return statements and the Catch.
            Me.OnDisableAutoRefresh(EventArgs.Empty)
            Dim RecordID As Long

            ' A positive _viewId is passed on as the record ID only while no extra filter SQL is
            ' set and the columns are not loaded. Otherwise -1 makes the view text be rebuilt from
            ' _viewSql.
            RecordID = _viewId
            If RecordID > 0 Then
                If (Not _extraFilterSql Is Nothing AndAlso _extraFilterSql <> "") OrElse _columnsLoaded Then
                    RecordID = -1
                End If
            End If

            If RecordID = -1 Then
                strTemp = _viewSql
                ' Everything from the first "INACTIVE" onward is cut off before any keyword is
                ' searched. For example, "... FROM v INACTIVE=0" keeps only "... FROM v ".
                If InStr(1, strTemp.ToUpper, "INACTIVE") <> 0 Then strTemp = Mid(strTemp, 1, InStr(strTemp.ToUpper, "INACTIVE") - 1)
                ' InStr is 1-based and returns 0 when the keyword is not found, so 0 means
                ' "absent" throughout this block.
                intKeywordPos = InStr(1, strTemp.ToUpper, "WHERE")
                intOrderBy = InStr(1, strTemp.ToUpper, "ORDER BY")
                ' A WHERE that comes after ORDER BY is not taken as the filter keyword.
                If intKeywordPos > intOrderBy Then
                    intKeywordPos = 0
                End If
                If intKeywordPos = 0 Then
                    intKeywordPos = InStr(1, strTemp.ToUpper, "ORDERBY")
                    If intKeywordPos = 0 Then
                        intKeywordPos = InStr(1, strTemp.ToUpper, "ORDERBY")
                    End If
                End If
                ' When no keyword position is found, the fixed marker INACTIVE_FILTER becomes the
                ' filter text.
                If intKeywordPos = 0 Then
                    strFilter = "INACTIVE_FILTER"
                Else
                    ' Walks left from the character before the keyword and collects one token.
                    ' Spaces, tabs and quotes are skipped until a character is collected, and the
                    ' next such character ends the scan; a ")" ends it at once. For "SELECT a FROM
                    ' tbl WHERE x=1 ORDER BY a", WHERE is at 19, the scan starts at the space at
                    ' 18, collects 17, 16 and 15, and stops at 14, giving "tbl".
                    For x As Integer = intKeywordPos - 1 To 1 Step -1
                        Select Case Mid(strTemp, x, 1)
                            Case " ", vbTab, "'"
                                If blnInToken Then
                                    Exit For
                                End If
                            Case ")"
                                Exit For
                            Case Else
                                blnInToken = True
                                ' Each "(" in the token raises intOpenParens, and the loop after
                                ' the scan prefixes that many ")" characters.
                                If Mid(strTemp, x, 1) = "(" Then
                                    intOpenParens = intOpenParens + 1
                                ElseIf Mid(strTemp, x, 1) = ")" Then
                                    intOpenParens = intOpenParens - 1
                                End If
                                strFilter = Mid(strTemp, x, 1) & strFilter
                        End Select
                    Next
                    ' An empty token, or one that is only WHERE, yields the marker WHERE_ORDER
                    ' instead.
                    If strFilter = "" Or strFilter.Trim.ToUpper = "WHERE" Then
                        strFilter = "WHERE_ORDER"
                    Else
                        For i As Integer = 1 To intOpenParens
                            strFilter = ")" & strFilter
                        Next
                        strFilter = "WHERE" & strFilter
                    End If
                End If
                ' strTemp is cut to start at its first "FROM". The select list is dropped, and the
                ' rest is appended after the entity base view name.
                strTemp = Mid(strTemp, InStr(1, strTemp.ToUpper, "FROM"))
                ' Joins "WHERE", the filter text, a space, the base view of EntityName, another
                ' space and the trimmed FROM part.
                strView = "WHERE" & strFilter & Chr(32) & _
                 _zalleviaApplication.GetEntityBaseView(EntityName) & Chr(32) & _
                strTemp.Trim
            Else
                strView = _viewSql
            End If

            Dim strMsgGUIObjectType As String
            Dim strMsgGUIAssembly As String
            Dim strMsgGUIEntity As String

            ' Three Messages attributes drive the GUI: an object type to retrieve from the
            ' repository, and an assembly and class name used to create the instance.
            strMsgGUIObjectType = _zalleviaApplication.GetEntityAttribute("Messages", "MessageSystemGUIObjectType")
            strMsgGUIAssembly = _zalleviaApplication.GetEntityAttribute("Messages", "MessageSystemGUIAssemblyName")
            strMsgGUIEntity = _zalleviaApplication.GetEntityAttribute("Messages", "MessageSourcesGUIEntity")

            If strMsgGUIObjectType <> "" Then
                ' The named object is retrieved before the GUI instance is created. An empty
                ' object type skips this step.
                _objectRepository.RetrieveObjectByName(strMsgGUIObjectType)
            End If

            ' If the created object does not implement IMessageGUI2, the CType throws and the
            ' general Catch publishes and displays the error.
            Dim vbMessageGUI As IMessageGUI2 = CType(InstanceCreator.CreateInstanceFromName(strMsgGUIAssembly, strMsgGUIEntity), IMessageGUI2)

            Dim key As String = Me._zalleviaApplication.GetEntityAttribute("Messages", "Key")

            ' Key is converted to Long for ShowDialog, so a non-numeric value is stopped here with
            ' a MessagingException, which the Catch below publishes and displays.
            If Not IsNumeric(key) Then
                Throw New MessagingException(Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal("Messaging Configuration error: The configured default messaging associated entity in the application setup for entity", "Messaging Configuration error: The configured default messaging associated entity in the application setup for entity 'Messages' is not properly configured. This attribute should equal the pk ID in the (Zallevia) associated entity table. Please contact your system administrator.", _userCredentials))
            End If

            Dim lngShowMessageSource As Long = -1

            vbMessageGUI.Config(Me._zalleviaApplication)

            ' The dialog opens only when ShowMessageSources returns a positive value. Zero or a
            ' negative value ends the method without showing anything.
            lngShowMessageSource = vbMessageGUI.ShowMessageSources(Me._entityId)

            If lngShowMessageSource > 0 Then
                Dim strMsgFilter As String
                strMsgFilter = GetSelectedIDsText()

                Dim MessageSourceType As MessageSystemSourceType
                ' A non-empty selection text other than "BLANK" means Page; otherwise a positive
                ' RecordID means Entity; otherwise the type is Other. For example, no selection
                ' with RecordID 42 gives Entity.
                If strMsgFilter IsNot Nothing AndAlso strMsgFilter.Length > 0 AndAlso strMsgFilter <> "BLANK" Then
                    MessageSourceType = MessageSystemSourceType.Page
                ElseIf RecordID > 0 Then
                    MessageSourceType = MessageSystemSourceType.Entity
                Else
                    MessageSourceType = MessageSystemSourceType.Other
                End If

                ' RecordID is -1 whenever the view text was rebuilt above, and strView then
                ' carries the rebuilt text.
                vbMessageGUI.ShowDialog(Me.ParentForm, CType(key, Long), lngShowMessageSource, MessageSourceType, RecordID, -1, strView, -1, strMsgFilter)
            End If

            Return
        Catch ex As Exception
            ' Every failure, including the configuration errors above, is published and shown to
            ' the user rather than thrown to the caller.
            ExceptionManager.PublishAndDisplayException(Me, ex, Nothing, _userCredentials)
            If Not dtData Is Nothing Then
                dtData.Dispose()
            End If
            Return
        Finally
            Me.OnEnableAutoRefresh(EventArgs.Empty)
        End Try
    End Sub
    Private Sub ShowAlertManager()
        Dim dlg As New AlertManagerForm
        Try
            Me.OnDisableAutoRefresh(EventArgs.Empty)

            dlg.Config(_zalleviaApplication, _entityId, _viewId, -1)
            ' Show is modeless and returns at once, so the Finally block re-enables auto-refresh
            ' while the alert form is still open.
            dlg.Show()
            Return
        Catch ex As Exception
            ExceptionManager.PublishAndDisplayException(Me, ex, Nothing, _userCredentials)
            Return
        Finally
            Me.OnEnableAutoRefresh(EventArgs.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ID cells of the grid's records joined by "|", for example "12|15|20", or an
    ''' empty string when the grid is Nothing.
    ''' </summary>
    Public Function GetRecordList() As String

        If Me.fgMain Is Nothing Then
            Return String.Empty
        End If

        Dim RecordIDs As New ArrayList(Me.fgMain.Rows.Count - 1)

        For Each dr As C1.Win.C1FlexGrid.Row In Me.fgMain.Rows
            ' Keeps every non-node row after row 0 and every level-0 node row. Skips row 0 when it
            ' is not a node, and every node deeper than level 0.
            If dr.Index = 0 OrElse dr.IsNode Then

                If Not dr.IsNode OrElse dr.Node.Level <> 0 Then
                    Continue For
                End If
            End If
            ' Each kept row's ID cell, level-0 node rows included, must convert to Long. Nothing
            ' here catches a failed conversion, so it throws to the caller.
            RecordIDs.Add(CType(dr.Item("ID"), Long))
        Next
        Return Join(RecordIDs.ToArray, "|")
    End Function

    ''' <summary>
    ''' Sets a wizard tool's small toolbar image from a file path, falling back to image 10 of
    ''' imgListToolbar.
    ''' </summary>
    Private Sub SetWizardItemIcon(ByVal strFilePath As String, ByVal imageToolButton As RecordToolData)
        Try
            ' An empty path, or a path with no file on disk, gets the fallback image. A Nothing
            ' path also reaches the fallback, because File.Exists returns False for it.
            If String.Empty.Equals(strFilePath) Then
                imageToolButton.Tool.SharedProps.AppearancesSmall.Appearance.Image = Me.imgListToolbar.Images(10)
            Else
                If File.Exists(strFilePath) Then
                    imageToolButton.Tool.SharedProps.AppearancesSmall.Appearance.Image = Image.FromFile(strFilePath)
                Else
                    imageToolButton.Tool.SharedProps.AppearancesSmall.Appearance.Image = Me.imgListToolbar.Images(10)
                End If
            End If
        Catch ex As Exception
            ' A file that exists but cannot be loaded as an image is published and replaced by the
            ' fallback; the caller never sees the exception.
            ExceptionManager.Publish(ex)
            imageToolButton.Tool.SharedProps.AppearancesSmall.Appearance.Image = Me.imgListToolbar.Images(10)
        End Try
    End Sub
    ''' <summary>
    '''     Sets up an action toolbar button with an image
    ''' </summary>
    Private Sub SetActionItemIcon(ByVal strFilePath As String, ByVal imageToolButton As ActionItem)
        ' Follows the same fallback rules as SetWizardItemIcon, applied to an ActionItem's tool.
        Try
            If String.Empty.Equals(strFilePath) Then
                imageToolButton.Tool.SharedProps.AppearancesSmall.Appearance.Image = Me.imgListToolbar.Images(10)
            Else
                If File.Exists(strFilePath) Then
                    imageToolButton.Tool.SharedProps.AppearancesSmall.Appearance.Image = Image.FromFile(strFilePath)
                Else
                    imageToolButton.Tool.SharedProps.AppearancesSmall.Appearance.Image = Me.imgListToolbar.Images(10)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            imageToolButton.Tool.SharedProps.AppearancesSmall.Appearance.Image = Me.imgListToolbar.Images(10)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the immediate action behind a list item. Items whose Data is not an ActionItem are
    ''' ignored.
    ''' </summary>
    Private Sub ExecuteActionItem(ByVal aListItem As ListItem)
        If TypeOf aListItem.Data Is ActionItem Then
            Dim btn As ActionItem = CType(aListItem.Data, ActionItem)
            Try

                ' Add the current View SQL to the command.  This allows the method to act according to the filtered data
                ' set, if the user requests filtering through the list of entities
                _zalleviaApplication.Command.Parameters.Remove(ZalleviaCommand.VIEW_SQL_PARAM)
                ' Calling Remove before Add keeps a single view SQL entry in the shared command,
                ' replacing any value left by an earlier action or wizard run.
                _zalleviaApplication.Command.Parameters.Add(ViewSQL, ZalleviaCommand.VIEW_SQL_PARAM)

                ' Add the current BaseView name to the command
                _zalleviaApplication.Command.Parameters.Remove(ZalleviaCommand.BASE_VIEW_PARAM)
                ' The base view name is replaced the same way. ExecuteWizardItem sets only the
                ' view SQL.
                _zalleviaApplication.Command.Parameters.Add(EntityBaseViewName, ZalleviaCommand.BASE_VIEW_PARAM)

                If btn.ObjectName <> Nothing Then
                    _objectRepository.RetrieveObjectByName(btn.ObjectName)
                End If
                ' Only InvalidCastException is handled here. It covers a class that does not
                ' implement IZalleviaAction as well as casts failing inside DoAction. Any other
                ' exception goes to the caller.
                Dim objIExecute As IZalleviaAction = CType(InstanceCreator.CreateInstanceFromName(btn.AssemblyName, btn.ClassName), IZalleviaAction)
                ' The action receives this control's entity and view IDs and the selected record
                ' IDs as Long values.
                objIExecute.DoAction(_zalleviaApplication, Me.EntityID, Me.ViewID, Me.GetSelectedIDs(GetType(Long)).ToArray)

            Catch icex As InvalidCastException
                ' Collects the context for the log: assembly, class, tooltip text, entity ID and
                ' view ID. This is published with the exception before the user sees the message.
                Dim oExtraData As New System.Collections.Specialized.NameValueCollection(4)

                If btn IsNot Nothing Then
                    oExtraData.Add(My.Resources.EntityViewerAssemblyNodeKey, btn.AssemblyName)
                    oExtraData.Add(My.Resources.EntityViewerClassNodeKey, btn.ClassName)
                    oExtraData.Add(My.Resources.EntityViewerToolbarConfigNodeKey, btn.Tool.SharedProps.ToolTipText)
                    oExtraData.Add("Entity ID", CStr(Me.EntityID))
                    oExtraData.Add("View ID", CStr(Me.ViewID))
                End If

                ExceptionManager.Publish(icex, oExtraData)
                Dim strMsg As String
                strMsg = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal("Immediate execution button can only" & vbCrLf & _
                                  "perform immediate actions." & vbCrLf & "Please make sure the ToolTipText is equal to an Action ID attribute or an Immediate Execution Tool in the Entity Viewer Toolbar Configuration setting.", "Immediate execution button can only" & vbCrLf & _
                                  "perform immediate actions." & vbCrLf & "Please make sure the ToolTipText is equal to an Action ID attribute or an Immediate Execution Tool in the Entity Viewer Toolbar Configuration setting.", Me.UserCredentials)
                ' Shows the user a localized error message, then the method returns. Other
                ' exception types are not caught here.
                MessageBox.Show(strMsg, ExceptionManager.MessageBoxCaption(Me), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs the generic wizard behind a list item. Items whose Data is not a RecordToolData are
    ''' ignored.
    ''' </summary>
    Private Sub ExecuteWizardItem(ByVal aListItem As ListItem)
        If TypeOf (aListItem.Data) Is RecordToolData Then
            Dim GenericWizardToolbarButton As RecordToolData = CType(aListItem.Data, RecordToolData)

            Try
                ' Add the current View SQL to the command.  This allows the method to act according to the filtered data
                ' set, if the user requests filtering through the list of entities
                _zalleviaApplication.Command.Parameters.Remove(ZalleviaCommand.VIEW_SQL_PARAM)
                _zalleviaApplication.Command.Parameters.Add(ViewSQL, ZalleviaCommand.VIEW_SQL_PARAM)

                If GenericWizardToolbarButton.ObjectName <> Nothing Then
                    _objectRepository.RetrieveObjectByName(GenericWizardToolbarButton.ObjectName)
                End If

                ' The created object must be a GenericWizardGUI; otherwise the cast throws the
                ' InvalidCastException handled below.
                Dim objWizardGUI As Zallevia.Framework.GenericWizard.WindowsControls.GenericWizardGUI = CType(InstanceCreator.CreateInstanceFromName(GenericWizardToolbarButton.AssemblyName, GenericWizardToolbarButton.ClassName), Zallevia.Framework.GenericWizard.WindowsControls.GenericWizardGUI)
                ' The wizard to run comes from the button's WizardID.
                objWizardGUI.WizardId = GenericWizardToolbarButton.WizardID
                ' _isReadOnly is set to True before DoAction and stays True after it returns. Only
                ' the InvalidCastException path below sets it back to False.
                _isReadOnly = True

                ' The wizard runs against the button's SourceEntityID, while the view ID and
                ' selected IDs come from this control.
                objWizardGUI.DoAction(_zalleviaApplication, GenericWizardToolbarButton.SourceEntityID, Me.ViewID, Me.GetSelectedIDs(GetType(Long)).ToArray)


            Catch icex As InvalidCastException
                Dim oExtraData As New System.Collections.Specialized.NameValueCollection(4)

                If GenericWizardToolbarButton IsNot Nothing Then
                    oExtraData.Add(My.Resources.EntityViewerAssemblyNodeKey, GenericWizardToolbarButton.AssemblyName)
                    oExtraData.Add(My.Resources.EntityViewerClassNodeKey, GenericWizardToolbarButton.ClassName)
                    oExtraData.Add(My.Resources.EntityViewerToolbarConfigNodeKey, GenericWizardToolbarButton.Tool.SharedProps.ToolTipText)
                    ' The logged entity ID is this control's EntityID, not the SourceEntityID
                    ' passed to the wizard.
                    oExtraData.Add("Entity ID", CStr(Me.EntityID))
                    oExtraData.Add("View ID", CStr(Me.ViewID))
                End If

                ExceptionManager.Publish(icex, oExtraData)

                MessageBox.Show(Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal("Generic Wizard toolbar buttons can only" & vbCrLf & _
                                  "perform immediate actions." & vbCrLf & "Please make sure the ToolTipText is equal to an Action ID attribute and Extra is equal to a Generic Wizard ID in the Entity Viewer Toolbar Configuration setting.", "Generic Wizard toolbar buttons can only" & vbCrLf & _
                                  "perform immediate actions." & vbCrLf & "Please make sure the ToolTipText is equal to an Action ID attribute and Extra is equal to a Generic Wizard ID in the Entity Viewer Toolbar Configuration setting.", Me.UserCredentials), ExceptionManager.MessageBoxCaption(Me), MessageBoxButtons.OK, MessageBoxIcon.Error)

                _isReadOnly = False

                Return
            End Try
        End If
    End Sub
End Class
