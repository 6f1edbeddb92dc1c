' Embeds filtered child lists inside the rows of this list's hierarchical grid, sizes a list to
' fit its grid contents, builds the SQL for a child list from entity metadata, and adjusts the
' context menu before it shows. AddSubViewRow reads the sub-view definition and the parent record
' from the grid's node tree. It then fills a new EntityListView, either through BuildChildQuery
' and ExecuteViewSQL or through a stored view with a filter. It calls GrowToFitResults on that
' list and registers it in _paintItems with its host row. ContextMenuPopup runs on each menu popup
' and brackets its changes with the BeforeContextMenuShow and AfterContextMenuShow events.
Imports Zallevia.Framework.Application
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinStatusBar
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.Reporting
Imports Infragistics.Win.UltraWinTabControl
Imports C1.Win.C1FlexGrid

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl


#Region " Windows Form Designer generated code "

#End Region

#Region "Properties"
    ''' <summary>
    ''' Used as the "no sort field found yet" value in BuildChildQuery.
    ''' </summary>
    Private Const kEmptyString As String = ""


    Public Event BeforeContextMenuShow As BeforeContextMenuEventHandler  'allows user to adjust context menu before showing
    ''' <summary>
    ''' Raised as the last step of ContextMenuPopup, after every menu item has been adjusted; it is
    ''' not raised when BeforeContextMenuShow cancels.
    ''' </summary>
    Public Event AfterContextMenuShow As AfterContextMenuEventHandler

    'This collection is used to store all of the ELVControls that have been created

#End Region

#Region "Opening sub-level ELV"
    ''' <summary>
    ''' The row is a child of a sub-view node, whose row UserData holds the index into SubViews.
    ''' That node's own parent row is the record the child list is filtered by, reached here through
    ''' two Parent hops.
    ''' </summary>
    Private Sub AddSubViewRow(ByVal row As C1.Win.C1FlexGrid.Row)
        Dim elv As New EntityListView
        'be sure to set user credentials when control is added to form
        Dim oELV As EntityListView = elv
        oELV.UserCredentials = _userCredentials

        ' The child list is configured as a compact embedded list: hierarchy on, toolbar and
        ' status bar off.
        elv.EnableHierarchy = True
        elv.ShowCaption = False
        elv.ShowToolbar = False
        elv.ShowStatusBar = False

        ' get the sub view info
        Dim oSubView As ELVSubView = SubViews(CInt(row.Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent).Row.UserData))
        elv.ShowCaption = True
        elv.Caption = oSubView.Name
        elv.EntityName = oSubView.EntityName
        ' target view is base on parent entity
        elv.ParentEntityName = Me.EntityName
        Try
            ' If the grandparent row has no ID column or the node walk fails, the error is
            ' published and ParentRecordID falls back to -1, so building the child list still
            ' continues.
            elv.ParentRecordID = row.Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent).GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent).Row.Item("ID")
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Publish(ex)
            elv.ParentRecordID = -1

        End Try
        Dim sSQL As String

        ' Generated sub-views are built from entity metadata; otherwise the stored view with
        ' SubViewID is used, filtered on the parent value.
        If oSubView.IsGenerated Then
            sSQL = BuildChildQuery(elv, oSubView.EntityName, oSubView.ChildLink, row.Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent).GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent).Row.Item(oSubView.ParentLink))

            elv.ExecuteViewSQL(sSQL)
        Else

            Try
                Dim oView As ViewInfo

                ' first try to open the view by its ID
                oView = _zalleviaApplication.View(oSubView.SubViewID, False)
                If Not oView Is Nothing Then
                    Dim sParentValue As String = CStr(row.Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent).GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent).Row.Item(oSubView.ParentLink))
                    ' Non-numeric parent values are quoted with embedded quotes doubled, e.g.
                    ' O'Brien becomes 'O''Brien', while 42 stays 42, giving the filter "ChildLink
                    ' = 42".
                    If Not IsNumeric(sParentValue) Then
                        sParentValue = "'" & Replace(sParentValue, "'", "''") & "'"
                    End If
                    elv.ExecuteView(oView.ViewID, False, oSubView.ChildLink & " = " & sParentValue)
                Else
                    ' use generic SQL
                    sSQL = BuildChildQuery(elv, oSubView.EntityName, oSubView.ChildLink, row.Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent).GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent).Row.Item(oSubView.ParentLink))

                    elv.ExecuteViewSQL(sSQL)
                    ' Reached only after the generic query has already run, so the child list
                    ' still shows results; the Catch below publishes the missing-ID message
                    ' instead of letting it escape.
                    Throw New ApplicationException(ELVConstants.GetResourceString("EXCEPTION_MSG_CANNOT_FIND_SUBVIEW_ID", CStr(oSubView.SubViewID)))
                End If
            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Publish(ex)
            End Try
        End If

        oSubView = Nothing
        ' oELV and elv are the same object, so this hides the new child list itself; clearing oELV
        ' leaves elv as the only local reference.
        oELV.Visible = False
        oELV = Nothing

        ' Clears the text in column 1 of the host row before the child list is placed in it.
        row.Item(1) = String.Empty

        ' resize the Row container to  the control
        elv.GrowToFitResults()
        ' The host row takes the height computed by GrowToFitResults, and its back colour is
        ' matched to the grid so the row blends with the embedded list.
        row.Height = elv.Height
        row.StyleFixedNew.BackColor = fgMain.BackColor

        ' Tracking the host in _paintItems keeps the grid, child list and row together; Refresh
        ' repaints the grid with the new row height.
        _paintItems.Add(New GridInnerListHost(Me.fgMain, elv, row))
        Me.fgMain.Refresh()

    End Sub


#End Region

#Region "GrowToFitResults"

    ''' <summary>
    ''' Grow the ELV to fit all results
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GrowToFitResults()
        _growToFitPending = True
        ' _growToFitPending is always True at this point, so only a started async load skips the
        ' sizing. The flag then stays set until FitSizeToGrid clears it.
        If _growToFitPending And Not _asyncLoadStarted Then
            ' FitSizeToGrid measures whatever fgMain holds now, so it must run after the results
            ' are loaded.
            FitSizeToGrid()
        End If
    End Sub

    Private Sub FitSizeToGrid()
        Dim nCalcWidth As Integer = 0
        ' Starts at 22 pixels before any row heights are added.
        Dim nCalcHeight As Integer = 22
        Dim lCurrentDefaultWidth As Long = 0
        Try
            'find the current column width.
            Dim col As C1.Win.C1FlexGrid.Column
            For Each col In Me.fgMain.Cols
                If col.Visible Then
                    ' A size of -1 means the column or row uses the grid default. For example,
                    ' visible columns of -1, 100 and 80 with a default of 75 give a width of 255.
                    If col.Width = -1 Then
                        nCalcWidth += Me.fgMain.Cols.DefaultSize
                    Else
                        nCalcWidth += col.Width
                    End If
                End If
            Next

            'find the current row height of all rows visible on the screen.
            Dim row As C1.Win.C1FlexGrid.Row
            For Each row In Me.fgMain.Rows
                If row.Visible Then
                    If row.Height = -1 Then
                        nCalcHeight += Me.fgMain.Rows.DefaultSize
                    Else
                        nCalcHeight += row.Height
                    End If
                End If
            Next
            ' With only one row, one extra default row height is added, so an empty result still
            ' leaves room for a blank line.
            If Me.fgMain.Rows.Count() = 1 Then

                nCalcHeight += Me.fgMain.Rows.DefaultSize
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
        Try

            If nCalcWidth = 0 Then
                nCalcWidth = 200
            End If
            If nCalcHeight = 0 Then
                nCalcHeight = 100
            End If
            ' InnerELVResize reports the new size to listeners. The Finally clears
            ' _growToFitPending even when measuring or resizing fails.
            Me.Size = New Drawing.Size(nCalcWidth, nCalcHeight)
            RaiseEvent InnerELVResize(nCalcWidth, nCalcHeight)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Publish(ex)
        Finally

            _growToFitPending = False
        End Try
    End Sub

#End Region

#Region "Form SQL"
    ''' <summary>
    ''' Adds an ELVColumn to ELV for every selected field and returns the matching SELECT. Fields
    ''' are chosen if they are DefaultInView, are named ID (case-insensitive), or are sequence
    ''' fields of a subtype entity. Example: fields ID, Name, Seq with ChildLink ParentID and value
    ''' 42 give "SELECT ID,Name,Seq FROM Db..View WHERE ParentID = 42 ORDER BY ParentID,Seq".
    ''' </summary>
    Private Function BuildChildQuery(ByVal ELV As EntityListView, ByVal EntityName As String, ByVal ChildLink As String, ByVal ParentLinkedValue As String) As String

        Dim EI As EntityInfo
        Dim EMDS As EntityLevelMetaData
        Dim bSubType As Boolean
        Dim strDatabase As String
        Dim strSQL As String
        Dim strViewName As String
        Dim DefaultSortField As String = kEmptyString
        Dim ColNew As ELVColumn

        EI = _zalleviaApplication.Entity(EntityName)
        With EI
            strDatabase = .BaseDatabase
            strViewName = .BaseView
            bSubType = .IsSubType

        End With
        'Run the Entity meta data and get all of the fields 
        'that are aviable in this entity.
        strSQL = "SELECT "
        ' Field metadata is fetched with the current user's credentials, and display names are
        ' localized to the user's culture when credentials exist.
        EMDS = MetadataSingleton.Instance.EntityMetaData(EntityName, _userCredentials)
        Dim EFMDR As EntityFieldMetaData
        For Each EFMDR In EMDS.Fields
            If EFMDR.DefaultInView OrElse (String.Compare(EFMDR.Name, "ID", True) = 0) OrElse (bSubType AndAlso EFMDR.IsSequence) Then
                'Add the field to the field array
                ColNew = New ELVColumn(EI, _viewId)
                ColNew.Name = EFMDR.Name
                If Not IsNothing(_userCredentials) Then
                    ColNew.DisplayName = CultureUtility.GetCultureLocal(EFMDR.DisplayName, _userCredentials.CultureID, _userCredentials)
                Else
                    ColNew.DisplayName = EFMDR.DisplayName
                End If
                ' In-place editing requires every condition: the entity allows it, and the field
                ' is updateable, stored in the table, not ID, and has no parent-linked value.
                ' Field-level security can then still deny it per field.
                If EMDS.AllowInPlaceEditing() AndAlso _
                   EFMDR.Updateable AndAlso _
                   EFMDR.InTable AndAlso _
                   EFMDR.Name <> "ID" AndAlso _
                   Len(ColNew.EntityField.ParentLinkedValue) = 0 Then

                    If EMDS.FieldLevelSecurity Then
                        ColNew.AllowInPlaceEdit = EFMDR.AllowInPlaceEditing
                    Else
                        ColNew.AllowInPlaceEdit = True
                    End If
                Else
                    ColNew.AllowInPlaceEdit = False
                End If

                ' Text-like and unknown types align left; dates, decimals, integers and money
                ' align right.
                Select Case LCase(EFMDR.SQLDataType)
                    Case "bit"
                        ColNew.Alignment = ViewFieldAlignment.Left
                    Case "char", "varchar", "nchar", "nvarchar"
                        ColNew.Alignment = ViewFieldAlignment.Left
                    Case "datetime", "smalldatetime"
                        ColNew.Alignment = ViewFieldAlignment.Right
                    Case "numeric", "decimal"
                        ColNew.Alignment = ViewFieldAlignment.Right
                    Case "smallint", "int", "bigint", "smallmoney", "money"
                        ColNew.Alignment = ViewFieldAlignment.Right
                    Case "text", "ntext", "uniqueidentifier"
                        ColNew.Alignment = ViewFieldAlignment.Left
                    Case Else
                        ColNew.Alignment = ViewFieldAlignment.Left
                End Select
                ' For subtype entities, an ID column that is not DefaultInView is still selected
                ' but kept hidden at zero width.
                If bSubType AndAlso Not EFMDR.DefaultInView AndAlso (String.Compare(EFMDR.Name, "ID", True) = 0) Then
                    ColNew.Width = 0
                    ColNew.Visible = False
                Else
                    ColNew.Width = 100
                    ColNew.Visible = True

                End If

                ELV.Columns.Add(ColNew)
                strSQL = strSQL & EFMDR.Name & ","

                ' The first sequence field in metadata order becomes the secondary sort key after
                ' ChildLink.
                If DefaultSortField.Length = 0 AndAlso EFMDR.IsSequence Then
                    DefaultSortField = EFMDR.Name
                End If

            End If
        Next

        If Not IsNumeric(ParentLinkedValue) Then
            ParentLinkedValue = "'" & Replace(ParentLinkedValue, "'", "''") & "'"
        End If

        ' Drops the trailing comma left by the field loop.
        strSQL = Microsoft.VisualBasic.Left(strSQL, strSQL.Length - 1)
        strSQL = strSQL & " FROM " & strDatabase & ".." & strViewName
        strSQL = strSQL & " WHERE " & ChildLink & " = " & ParentLinkedValue
        If DefaultSortField <> kEmptyString Then
            strSQL = strSQL & " ORDER BY " & ChildLink & "," & DefaultSortField
        End If

        Return strSQL

    End Function
#End Region


#Region "Context Menu"
    'Show the context menu
    Private Sub ContextMenuPopup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ELVContextMenu.Popup

        Dim bOpenAndDelete As Boolean = False

        Dim bCancel As Boolean = False
        ' If a handler sets bCancel to True, all menu updating is skipped, including
        ' AfterContextMenuShow.
        RaiseEvent BeforeContextMenuShow(bCancel)

        If Not bCancel Then
            'Enable or disable the first set of menus
            If fgMain.Rows.Count() > 1 Then
                'More than 1 record
                m_mnuFindFirst.Text = String.Format(CultureUtility.GetCultureLocal("EntityListView.ContextMenu.FindFirst", _
                                                                            "Find first record with ""%1$s"" that " & _
                                                                            "starts with", UserCredentials), _
                                             fgMain.Cols.Item(_findColumnIndex).Caption).Trim
                m_mnuFindNext.Text = String.Format(CultureUtility.GetCultureLocal("EntityListView.ContextMenu.FindNext", _
                                                                           "Find next record with ""%1$s"" that " & _
                                                                           "starts with", UserCredentials), _
                                           fgMain.Cols.Item(_findColumnIndex).Caption).Trim
                ' The menu item just before Find First is shown or hidden together with the Find
                ' items.
                ELVContextMenu.MenuItems(m_mnuFindFirst.Index() - 1).Visible() = True
                m_mnuFindFirst.Visible() = True
                m_mnuFindNext.Visible() = True
            Else
                'Less than 2.  Don't need to display this
                ELVContextMenu.MenuItems(m_mnuFindFirst.Index() - 1).Visible() = False
                m_mnuFindFirst.Visible() = False
                m_mnuFindNext.Visible() = False
            End If

            'Enable or disable the second set of menus

            'check to see if the row is in focus, in order to enable the new,open and delete lines of the context menu
            If (Me.fgMain.Row > 0 AndAlso Me.fgMain.Row < Me.fgMain.Rows.Count()) Then
                If Me.fgMain.Rows(Me.fgMain.Row).IsNode AndAlso Me.fgMain.Rows(Me.fgMain.Row).Node.Level > 0 Then
                    bOpenAndDelete = False
                Else
                    bOpenAndDelete = True
                End If
            End If
            ' New, Open and Delete all need the matching entity permission and control setting,
            ' and are disabled while in-place edit mode is on.
            mnuNew.Enabled = _entityPermissions.Create = EntityPermissionType.Allow And Me._allowNewRecord And Not Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode

            mnuOpen.Enabled = _entityPermissions.Read = EntityPermissionType.Allow And Me._allowOpenRecord And bOpenAndDelete And Not Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode
            mnuDelete.Enabled = _entityPermissions.Delete = EntityPermissionType.Allow And Me._allowDeleteRecords And bOpenAndDelete And Not Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode
            ' Subtype lists hide the record-level tools entirely instead of merely disabling them.
            If _useSubTypes Then
                mnuReportWizard.Visible = False
                mnuPrintRecord.Visible = False
                mnuRecordHistory.Visible = False
                mnuMergeRecords.Visible = False
                mnuObjectViewer.Visible = False
                mnuAddToList.Visible = False
            Else
                mnuReportWizard.Enabled = bOpenAndDelete
                mnuPrintRecord.Enabled = bOpenAndDelete
                mnuRecordHistory.Enabled = bOpenAndDelete
                ' Merge and Object Viewer appear only with the matching permission, and are
                ' enabled only when a top-level record is current.
                mnuMergeRecords.Visible = _entityPermissions.Merge = EntityPermissionType.Allow
                mnuMergeRecords.Enabled = mnuMergeRecords.Visible And bOpenAndDelete
                mnuObjectViewer.Visible = _entityPermissions.ObjectViewer = EntityPermissionType.Allow
                mnuObjectViewer.Enabled = mnuObjectViewer.Visible And bOpenAndDelete

                mnuAddToList.Enabled = bOpenAndDelete
            End If

            ' The Messaging menu entry and its separator follow the visibility of the
            ' corresponding toolbar tool.
            If uToolbar.Tools.Item(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ")).SharedProps.Visible Then
                mnuMessaging.Visible = True
                MessagingSeperator.Visible = True
            Else
                mnuMessaging.Visible = False
                MessagingSeperator.Visible = False
            End If

            mnuPrintView.Enabled = False

            ' Clearing the row selection is offered only when at least one grid row is selected.
            Me.ClearRowSelectionMenu.Enabled = (Me.fgMain.Rows.Selected.Count > 0)
            RaiseEvent AfterContextMenuShow()
        End If
    End Sub

#End Region



End Class ' EntityListView
