' Keeps the entity list control's grid (fgMain) and its preview panel in step with entity records,
' searches a grid column for text, and sets the control up as a dashboard part. UpdateRow finds
' the grid row whose key column matches an entity's RecordID and copies field values into it,
' calling IsEncryptedField to follow joined or linked field metadata so encrypted values are
' written as stored. ShowFormTemplate either refreshes or rebuilds a form template layout in the
' splitter's second panel, steered by _formContext, _formTemplate, _formComponent and the
' _fitSplitterToTemplate and _forcePreviewReload flags. FindMenuClick drives FindRow through
' _findPattern, _findStartRow and _findColumnIndex, which persist between clicks so a find-next
' resumes after the previous hit. Config needs Properties filled first, and it sets
' _zalleviaApplication before IsPagingRequired and the view execution use it.
Option Explicit On

Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DigitalDashboard
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.WindowsForms

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent

#Region "Controls"
#End Region

#Region "Private Members"
#End Region

    ''' <summary>
    ''' RowIndex is only a hint for where the record probably sits: -1 means no hint, and the method
    ''' still finds the row by RecordID. If the grid has no key column, nothing is written.
    ''' </summary>
    Protected Overridable Sub UpdateRow(ByVal RowIndex As Integer, ByVal GE As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase)
        ' Accepted values are -1 or 1 to Rows.Count - 1; with 10 rows that is -1 or 1..9. Row 0 is
        ' excluded because every search below starts at row 1.
        If RowIndex = 0 OrElse RowIndex < -1 OrElse RowIndex >= fgMain.Rows.Count Then
            Throw New ArgumentOutOfRangeException(StringLookup.Decode("ᒻᓘᓠᒲᓗᓍᓎᓡ"), StringLookup.Decode("ᒶᓞᓜᓝᒉᓋᓎᒉᒖᒚᒉᓘᓛᒉᓐᓛᓎᓊᓝᓎᓛᒉᓝᓑᓊᓗᒉᒙᒉᓊᓗᓍᒉᓕᓎᓜᓜᒉᓝᓑᓊᓗᒉᓝᓑᓎᒉᓗᓞᓖᓋᓎᓛᒉᓘᓏᒉᒻᓘᓠᓜᒉᓒᓗᒉᓝᓑᓎᒉᓐᓛᓒᓍᒗ"))
        End If
        ' A missing entity raises ArgumentOutOfRangeException rather than ArgumentNullException,
        ' so callers that catch by type must expect that.
        If GE Is Nothing Then
            Throw New ArgumentOutOfRangeException(StringLookup.Decode("ᒰᒮ"), StringLookup.Decode("ᒶᓞᓜᓝᒉᓋᓎᒉᓜᓎᓝᒉᓝᓘᒉᓊᒉᓟᓊᓕᓒᓍᒉᓛᓎᓏᓎᓛᓎᓗᓌᓎᒗ"))
        End If
        Dim iRow As Integer = -1
        Dim iIdCol As Integer
        Dim iImageHeight As Integer
        ' check recordid col first since it is not a field normally
        If fgMain.Cols.Contains(StringLookup.Decode("ᒲᒭ")) Then
            iIdCol = fgMain.Cols(StringLookup.Decode("ᒲᒭ")).Index
            ' Rows are tried in order: the hinted row, then the grid's current row, then a scan
            ' from row 1, and the first match wins. IsNumeric keeps CLng from throwing on blank or
            ' text cells.
            If RowIndex >= 0 AndAlso IsNumeric(fgMain.Rows(RowIndex)(iIdCol)) Then
                If CLng(fgMain.Rows(RowIndex)(iIdCol)) = GE.RecordID Then
                    iRow = RowIndex
                End If
            End If
            ' The selected row is checked before the full scan because an edited record is usually
            ' the one the user has selected.
            If iRow = -1 AndAlso IsNumeric(fgMain.Rows(fgMain.Row)(iIdCol)) Then
                If CLng(fgMain.Rows(fgMain.Row)(iIdCol)) = GE.RecordID Then
                    iRow = fgMain.Row
                End If
            End If
            If iRow = -1 Then
                ' Linear scan; if two rows carry the same RecordID, the lowest one is updated.
                For j As Integer = 1 To fgMain.Rows.Count - 1
                    If IsNumeric(fgMain.Rows(j)(iIdCol)) Then
                        If CLng(fgMain.Rows(j)(iIdCol)) = GE.RecordID Then
                            iRow = j
                            Exit For
                        End If
                    End If
                Next
            End If
            ' When no row matches, the call returns quietly and the grid is unchanged.
            If iRow <> -1 Then
                ' j walks grid columns and i walks the view's Columns list (1-based, read as
                ' Columns(i - 1)). Both advance together, so grid column j always pairs with the
                ' same view column.
                Dim jStart As Integer = 1
                Dim i As Integer = 1
                Dim iLast As Integer = fgMain.Cols.Count - 1
                Dim strField As String
                Dim bOK As Boolean
                Dim strImageError As String
                ' When this extra grid column exists, copying starts one column later and the last
                ' grid column is left out of the range.
                If fgMain.Cols.Contains(StringLookup.Decode("ᓧᒼᓞᓋᒿᓒᓎᓠᒬᓊᓙᓝᓒᓘᓗ")) Then
                    iLast = iLast - 1
                    jStart = 2
                End If
                ' if the ID column isn't a view column, skip
                ' the hidden ID column
                If Not Columns.Contains(StringLookup.Decode("ᒲᒭ")) Then
                    If jStart = 2 Then
                        jStart = jStart + 1
                    Else
                        jStart = jStart + 1
                    End If
                End If
                ' Columns must hold at least iLast - jStart + 1 entries, because every grid column
                ' in the range reads Columns(i - 1).
                For j As Integer = jStart To iLast
                    If Columns(i - 1).EntityField IsNot Nothing Then
                        strField = Columns(i - 1).EntityField.Name
                        ' The comparison ignores case. Columns from another entity are skipped,
                        ' but i still advances at the bottom of the loop, so the pairing stays
                        ' intact.
                        If String.Compare(Columns(i - 1).EntityField.Entity.Name, Me.EntityName, True) = 0 Then
                            ' make sure both are the same entity name so a field such as RecordID maps correctly
                            bOK = (GE.Fields.IndexOf(strField) <> -1)
                            ' Fields the entity does not carry leave their cells as they were.
                            If bOK Then
                                ' For this exact SQL type, Nothing or 0 becomes False and any
                                ' other value becomes True. CInt requires the stored value to be
                                ' numeric.
                                If LCase(GE.Fields(strField).SQLDataType) = StringLookup.Decode("ᓋᓒᓝ") Then
                                    If GE.GetValue(strField) Is Nothing OrElse CInt(GE.GetValue(strField)) = 0 Then
                                        fgMain.Rows(iRow)(j) = False
                                    Else
                                        fgMain.Rows(iRow)(j) = True
                                    End If
                                ElseIf GE.Fields(strField).SQLDataType.ToLower.IndexOf(StringLookup.Decode("ᓍᓊᓝᓎ")) <> -1 Then
                                    ' Values that are not dates, and values equal to the
                                    ' DateSerial sentinel, leave the cell's earlier content in
                                    ' place rather than clearing it.
                                    If IsDate(GE.GetValue(strField)) Then
                                        ' If the default date is set, don't display it
                                        If DateTime.Compare(CDate(GE.GetValue(strField)), DateSerial(1900, 1, 1)) <> 0 Then
                                            fgMain.Rows(iRow)(j) = GE.GetValue(strField)
                                        End If
                                    End If
                                ElseIf LCase(GE.Fields(strField).SQLDataType) = StringLookup.Decode("ᓟᓊᓛᓋᓒᓗᓊᓛᓢ") OrElse LCase(GE.Fields(strField).SQLDataType) = StringLookup.Decode("ᓟᓊᓛᓋᓒᓗᓊᓛᓢᒑᓖᓊᓡᒒ") Then
                                    ' special condition, image data
                                    strImageError = ""
                                    ' The image goes to the column found by field name, not to
                                    ' column j; the error text replaces the cell text only when
                                    ' one is returned.
                                    fgMain.SetCellImage(iRow, fgMain.Cols(strField).SafeIndex, byteArrayToImage(TryCast(GE.GetValue(strField), Byte()), iImageHeight, strImageError))
                                    If Not String.IsNullOrEmpty(strImageError) Then
                                        fgMain.SetData(iRow, fgMain.Cols(strField).SafeIndex, strImageError, False)
                                    End If
                                ElseIf GE.Fields(strField).EncryptData Then
                                    ' field data is encrypted, we shouldn't decrypt it here
                                    fgMain.Rows(iRow)(j) = GE.Fields(strField).EncryptedData
                                ElseIf Not GE.Fields(strField).InTable AndAlso IsEncryptedField(_zalleviaApplication.Entity(GE.EntityName).EntityMetaData.Fields(strField)) Then
                                    ' field is encrypted, don't decrypt it here
                                    fgMain.Rows(iRow).Item(j) = GE.Fields(strField).EncryptedData
                                Else
                                    ' All other types are copied as returned, Nothing included.
                                    fgMain.Rows(iRow)(j) = GE.GetValue(strField)
                                End If
                            End If
                        End If
                    End If
                    ' Incremented on every pass, including skipped columns, so the i/j pairing
                    ' never drifts.
                    i = i + 1
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows a field's join first, or else its link, to the target entity's field metadata,
    ''' recursing until it reaches a field stored in the table, and returns that field's
    ''' EncryptData. A field with neither a join nor a link gives False. bOK is assigned only after
    ''' each lookup succeeds, so an exception is published and False is returned. Example: A is
    ''' joined to B, which is not in the table; B is linked to C, which is in the table and
    ''' encrypted; the result is True after one recursion.
    ''' </summary>
    Private Function IsEncryptedField(ByVal field As EntityFieldMetaData) As Boolean
        Dim bOK As Boolean = False
        Try
            ' When both a join and a link are set, only the join is followed.
            If field.JoinedField <> "" OrElse field.LinkedEntityField <> "" Then
                If field.JoinedField <> "" Then
                    ' joined field specified, use it
                    field = _zalleviaApplication.Entity(field.JoinedEntity).EntityMetaData.Fields(field.JoinedField)
                    If field.InTable Then
                        If field.EncryptData Then
                            bOK = True
                        Else
                            bOK = False
                        End If
                    Else
                        bOK = IsEncryptedField(field)
                    End If
                Else
                    ' linked field specified
                    field = _zalleviaApplication.Entity(field.LinkedEntity).EntityMetaData.Fields(field.LinkedEntityField)
                    If field.InTable Then
                        If field.EncryptData Then
                            bOK = True
                        Else
                            bOK = False
                        End If
                    Else
                        bOK = IsEncryptedField(field)
                    End If
                End If
            Else
                bOK = False
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
        Return bOK

    End Function

#Region "Execute View"

    ''' <summary>
    ''' recordID is the record to load into the preview, not a grid index. Each call either
    ''' refreshes the existing layout with a new entity, builds a new layout, or only collapses the
    ''' panel.
    ''' </summary>
    Private Sub ShowFormTemplate(ByVal formTemplateID As Integer, ByVal recordID As Integer)
        Dim pnl As Panel = SplitContainer1.Panel2
        pnl.SuspendLayout()
        ' make sure formtemplateID is correct for row
        ' if applicable
        If Not _formContext Is Nothing AndAlso _formContext.GE IsNot Nothing AndAlso _formContext.GE.EntityName IsNot Nothing Then
            If String.Compare(_formContext.GE.EntityName.ToString(), EntityName.ToString(), True) <> 0 Then
                ' clear out the current form template context
                _formContext = Nothing
            End If
        End If
        If Not _formTemplate Is Nothing Then
            ' A different template ID discards the current layout so the create branch builds one
            ' for the new template.
            If formTemplateID <> _formTemplate.FormTemplateID Then
                ' force creation of new layout control
                _formTemplate = Nothing
                ' Setting _fitSplitterToTemplate makes the new layout resize the splitter once, and
                ' _forcePreviewReload forces the create branch below even when the other condition is
                ' false.
                _fitSplitterToTemplate = True
                _forcePreviewReload = True
            End If
        End If
        ' recordID is passed on to GetEntityObject as the record to show, not used as a grid
        ' index; recordID <= 0 never loads a record here.
        If ((_previewRowIndex <> _currentRowIndex) AndAlso (recordID > 0)) Or _forcePreviewReload Then
            ' Fast path: context, layout and component all exist, so only the entity is reloaded
            ' and the component refreshed, with no new controls.
            If Not _formContext Is Nothing AndAlso Not _formTemplate Is Nothing AndAlso Not _formComponent Is Nothing Then
                SplitContainer1.Panel2Collapsed = False
                _formContext.GE = _zalleviaApplication.GetEntityObject(EntityName, CType(recordID, Long))
                _formComponent.Refresh()
            Else
                ' form doesn't exist yet...
                Call Globals.CreateFormTemplateLayoutControl(Me, _formTemplate, CType(formTemplateID, Long), _zalleviaApplication, _objectRepository)
                ' add to panel...
                pnl.Controls.Clear()
                ' The panel is cleared first so it only ever holds the one new layout.
                pnl.Controls.Add(_formTemplate)
                _formTemplate.Name = StringLookup.Decode("ᓕᓊᓢᒶᓊᓒᓗᒹᓛᓎᓟᓒᓎᓠᒹᓊᓗᓎ")
                _formTemplate.Dock = DockStyle.Fill
                _formTemplate.Visible = True
                _formTemplate.BringToFront()
                ' The context wraps a freshly loaded entity. If that entity has RecordID <= 0, the
                ' panel collapses and _formComponent is not assigned, so the next reload takes
                ' this create branch again.
                _formContext = New ZalleviaFormTemplateContext(_zalleviaApplication.GetEntityObject(EntityName, CType(recordID, Long)))
                If _formContext.GE.RecordID <= 0 Then
                    SplitContainer1.Panel2Collapsed = True
                Else
                    SplitContainer1.Panel2Collapsed = False
                    ' pass the property to the layout so it can if used
                    _formContext.Properties.AddProperty(StringLookup.Decode("ᒽᓎᓖᓙᓕᓊᓝᓎᒲᒭ"), formTemplateID)
                    ' assign the properties
                    _formComponent = _formTemplate
                    ' The context must be configured on the component before Show, so the layout
                    ' sees the entity and the added property when it displays.
                    _formComponent.FormComponentConfig(_formContext)
                    _formComponent.Show()
                    If _fitSplitterToTemplate Then
                        ' Example: a 600-pixel container and a 250-pixel template put the splitter
                        ' at 350, giving the second panel about the template's height. A taller
                        ' template leaves the splitter alone.
                        Dim iDiff As Integer = SplitContainer1.Height - _formTemplate.Height
                        If iDiff > 0 Then
                            SplitContainer1.SplitterDistance = iDiff
                        End If
                        ' Cleared after one fit, so later reloads keep whatever splitter position
                        ' the user chose.
                        _fitSplitterToTemplate = False
                    End If
                End If
                ' Reset after every rebuild, whether or not a record was loaded, so the next call
                ' is not forced again.
                _forcePreviewReload = False
            End If
        Else
            ' With no record to show and no reload, an open preview panel is hidden.
            If recordID <= 0 AndAlso Not SplitContainer1.Panel2Collapsed Then
                SplitContainer1.Panel2Collapsed = True
            End If
        End If
        pnl.ResumeLayout()
        pnl = Nothing
    End Sub

#End Region

#Region "Menu Event Handlers"
#Region "Edit Menu"

    ''' <summary>
    ''' Both find items share this handler. Find-first prompts for text and searches from row 1;
    ''' find-next continues below the last hit and offers to wrap to the top.
    ''' </summary>
    Private Sub FindMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_mnuFindFirst.Click, m_mnuFindNext.Click
        Try
            ' don't want to refresh the ENTIRE grid when we're just searching
            ' and may not be searching at all if _findPattern is nothing.
            OnDisableAutoRefresh(EventArgs.Empty)
            ' An empty pattern or a previous miss (a negative _findStartRow) sends a find-next
            ' click down the find-first path, so the user is prompted again.
            If _findPattern Is Nothing OrElse _findPattern.Length < 1 OrElse _findStartRow < 0 Then
                sender = Me.m_mnuFindFirst 'force it to find first. First time it is clicked
            End If
            If sender Is Me.m_mnuFindFirst Then
                Dim msg As String
                Dim strTitle As String
                strTitle = CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗ"), StringLookup.Decode("ᒯᓒᓗᓍᒉᓒᓗᒉᒬᓘᓕᓞᓖᓗ"), UserCredentials)
                If Not Me._zalleviaApplication Is Nothing Then
                    ' The caption of the searched column is inserted into the prompt. The branch
                    ' below builds the same prompt by string concatenation instead of
                    ' String.Format.
                    msg = String.Format(CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗᒗᒮᓗᓝᓎᓛᒽᓎᓡᓝᒯᓘᓛᒼᓎᓊᓛᓌᓑ"), StringLookup.Decode("ᒹᓕᓎᓊᓜᓎᒉᓎᓗᓝᓎᓛᒉᓝᓑᓎᒉᓝᓎᓡᓝᒉᓢᓘᓞᒉᓊᓛᓎᒉᓜᓎᓊᓛᓌᓑᓒᓗᓐᒉᓏᓘᓛᒉᓒᓗᒉᓝᓑᓒᓜᒉᓌᓘᓕᓞᓖᓗᒉᓄᓤᒙᓦᓆᒗ"), UserCredentials), fgMain.Cols(_findColumnIndex).Caption)
                    _findPattern = ZalleviaMessageBox.ShowInputBox(Me._userCredentials, msg, strTitle, _findPattern)
                Else
                    _findPattern = ZalleviaMessageBox.ShowInputBox(Me._userCredentials, CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗᒗᒮᓗᓝᓎᓛᒼᓎᓊᓛᓌᓑᒽᓎᓡᓝ"), StringLookup.Decode("ᒹᓕᓎᓊᓜᓎᒉᓎᓗᓝᓎᓛᒉᓝᓑᓎᒉᓝᓎᓡᓝᒉᓢᓘᓞᒉᓊᓛᓎᒉᓜᓎᓊᓛᓌᓑᓒᓗᓐᒉᓏᓘᓛᒉᓒᓗᒉᓝᓑᓒᓜᒉᓌᓘᓕᓞᓖᓗᒉᓄ"), UserCredentials) & fgMain.Cols(_findColumnIndex).Caption & StringLookup.Decode("ᓆᒗ"), strTitle, _findPattern)
                End If
                ' If input is cancelled or empty, no search runs and _findStartRow keeps its
                ' previous value.
                If Not _findPattern Is Nothing AndAlso _findPattern.Length >= 1 Then
                    _findStartRow = FindRow(1, _findColumnIndex, _findPattern)
                    ' The message receives the pattern through rgMsg. The negative _findStartRow
                    ' makes the next click prompt again.
                    If _findStartRow < 0 Then
                        Dim rgMsg(0) As String
                        rgMsg(0) = _findPattern
                        ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗᒗᒷᓘᒻᓎᓌᓘᓛᓍᒯᓘᓞᓗᓍ"), StringLookup.Decode("ᒷᓘᒉᒻᓎᓌᓘᓛᓍᓜᒉᓠᓎᓛᓎᒉᓏᓘᓞᓗᓍᒉᓝᓑᓊᓝᒉᓖᓊᓝᓌᓑᒉᓝᓑᓎᒉᓌᓛᓒᓝᓎᓛᓒᓊᒉᓄᓤᒙᓦᓆᒗ"), UserCredentials, MsgBoxStyle.OkOnly, StringLookup.Decode("ᒯᓒᓗᓍᒉᓒᓗᒉᒬᓘᓕᓞᓖᓗ"), StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗ"), rgMsg)
                    End If
                End If
            Else
                ' Example: the last hit at row 7 starts this search at row 8. If nothing matches
                ' below it, the user can restart the search from row 1.
                _findStartRow = FindRow(_findStartRow + 1, _findColumnIndex, _findPattern)
                If _findStartRow < 0 Then
                    If ZalleviaMessageBox.ShowMsgBox(CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗᒗᒼᓝᓊᓛᓝᒪᓐᓊᓒᓗ"), StringLookup.Decode("ᒷᓘᒉᓛᓎᓌᓘᓛᓍᓜᒉᓏᓘᓞᓗᓍᒉᓝᓑᓊᓝᒉᓖᓊᓝᓌᓑᒉᓝᓑᓎᒉᓌᓛᓒᓝᓎᓛᓒᓊᒗᒉᒼᓝᓊᓛᓝᒉᓊᓐᓊᓒᓗᒉᓏᓛᓘᓖᒉᓝᓑᓎᒉᓝᓘᓙᒉᓘᓏᒉᓝᓑᓎᒉᓟᓒᓎᓠᒨ"), UserCredentials), MsgBoxStyle.YesNo Or MsgBoxStyle.Information, CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗ"), StringLookup.Decode("ᒯᓒᓗᓍᒉᓒᓗᒉᒬᓘᓕᓞᓖᓗ"), UserCredentials)) = MsgBoxResult.Yes Then
                        _findStartRow = FindRow(1, _findColumnIndex, _findPattern)
                        If _findStartRow < 0 Then
                            Dim rgMsg(0) As String
                            rgMsg(0) = _findPattern
                            ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗᒗᒷᓘᒻᓎᓌᓘᓛᓍᒯᓘᓞᓗᓍ"), StringLookup.Decode("ᒷᓘᒉᒻᓎᓌᓘᓛᓍᓜᒉᓠᓎᓛᓎᒉᓏᓘᓞᓗᓍᒉᓝᓑᓊᓝᒉᓖᓊᓝᓌᓑᒉᓝᓑᓎᒉᓌᓛᓒᓝᓎᓛᓒᓊᒉᓄᓤᒙᓦᓆᒗ"), UserCredentials, MsgBoxStyle.OkOnly, StringLookup.Decode("ᒯᓒᓗᓍᒉᓒᓗᒉᒬᓘᓕᓞᓖᓗ"), StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗᒗᒯᓒᓗᓍᒲᓗᒬᓘᓕᓞᓖᓗ"), rgMsg)
                        End If
                    End If
                End If
            End If
            ' Only a real hit moves the selection; -1 leaves the current row as it was.
            If _findStartRow > 0 Then
                ' highlight the row
                fgMain.Row = _findStartRow
            End If
        Catch ex As Exception
            ExceptionManager.PublishAndDisplayException(Me, ex, Nothing, _userCredentials)
        Finally
            ' Runs even after an exception, so the auto-refresh disabled at the start is always
            ' turned back on.
            OnEnableAutoRefresh(EventArgs.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first row at or below iRowStart whose cell in column iCol contains strText,
    ''' ignoring case, or -1. Example: "ab" matches a cell holding "Cabin". Row 0 and column 0 are
    ''' never searched.
    ''' </summary>
    Private Function FindRow(ByVal iRowStart As Integer, ByVal iCol As Integer, ByVal strText As String) As Integer
        If iRowStart >= 1 AndAlso iRowStart < fgMain.Rows.Count Then
            If iCol >= 1 AndAlso iCol < fgMain.Cols.Count Then
                If strText IsNot Nothing AndAlso strText.Length >= 1 Then
                    ' A start row past the last row fails the first test and returns -1, which
                    ' FindMenuClick treats as no match.
                    For iRow As Integer = iRowStart To fgMain.Rows.Count - 1
                        ' Only search on rows for data entity
                        If (Not fgMain.Rows(iRow).IsNode) OrElse (fgMain.Rows(iRow).Node.Level = 0) Then
                            ' Convert.ToString turns an empty cell into an empty string, so it
                            ' never matches a non-empty pattern.
                            If Convert.ToString(fgMain.GetData(iRow, iCol)).ToLower.IndexOf(strText.ToLower) >= 0 Then
                                Return iRow
                            End If
                        End If
                    Next
                End If
            End If
        End If
        Return -1
    End Function

#End Region
#End Region

#Region "Commands For Digital Dashboard Wizard"

    ''' <summary>
    ''' Arguments are checked before any state is set. _zalleviaApplication must be assigned before
    ''' IsPagingRequired and the view execution at the end, both of which use it.
    ''' </summary>
    Public Overloads Sub Config(ByVal ApplicationObject As ZalleviaApplication, ByVal Area As IDashboardArea, ByVal PartID As Long, ByVal Orientation As ComponentOrientation) Implements IDashboardComponent.Config
        If Area Is Nothing Then
            Throw New ArgumentNullException("Area")
        End If
        If ApplicationObject Is Nothing Then
            Throw New ArgumentNullException("ApplicationObject")
        End If
        Me._updateMruList = False

        Me.UserCredentials = ApplicationObject.UserCredentials
        Me._partId = PartID
        Me._zalleviaApplication = ApplicationObject
        Me._dashboardArea = Area
        Me._componentOrientation = Orientation
        Me.Caption = Convert.ToString(Me.Properties(StringLookup.Decode("ᓌᓊᓙᓝᓒᓘᓗ")))
        Me._captionLocked = True
        Me.NewRecordParameters = Convert.ToString(Me.Properties(StringLookup.Decode("ᓗᓎᓠᒉᓛᓎᓌᓘᓛᓍᒉᓙᓊᓛᓊᓖᓜ")))
        ' assume this is an Entity-based Grid
        Me.EntityName = Convert.ToString(Me.Properties(StringLookup.Decode("ᓎᓗᓝᓒᓝᓢ")))
        ' Default setting is to show hierarchy
        Me.EnableHierarchy = True
        Dim strView As String = CStr(Me.Properties(StringLookup.Decode("ᓜᓚᓕ")))
        ' Paging turns on when the view-type property equals the decoded value, or when the SQL
        ' text needs it according to IsPagingRequired.
        If CStr(Me.Properties(StringLookup.Decode("ᓟᓒᓎᓠᒉᓝᓢᓙᓎ"))).ToLower = StringLookup.Decode("ᓟᓒᓎᓠᒉᓒᓍ") OrElse IsPagingRequired(strView) Then
            Me.EnablePaging = True
        Else
            Me.EnablePaging = False
        End If
        Me.ShowCaption = False
        Me.ShowStatusBar = False
        Me.ShowToolbar = True
        Me.AlternateRowBackColor = SystemColors.Info
        ' ApplicationObject was already checked for Nothing above, so only the credentials and a
        ' CultureID of 0 or more decide whether text is localized.
        If Not ApplicationObject Is Nothing _
          AndAlso Not ApplicationObject.UserCredentials Is Nothing _
          AndAlso ApplicationObject.UserCredentials.CultureID > -1 Then
            ApplyLocalizedText()
            ELVConstants.UserCredentials = ApplicationObject.UserCredentials
        End If
        Me.ApplySkin()
        ' The same property test picks execution by numeric view ID or by SQL text. Val yields 0
        ' when the ID property is not numeric.
        If CStr(Me.Properties(StringLookup.Decode("ᓟᓒᓎᓠᒉᓝᓢᓙᓎ"))).ToLower = StringLookup.Decode("ᓟᓒᓎᓠᒉᓒᓍ") Then
            Me.ExecuteView(CLng(Val(Me.Properties(StringLookup.Decode("ᓟᓒᓎᓠᓒᓍ")))))
        Else
            Me.ExecuteViewSQL(strView)
        End If
    End Sub

    ''' <summary>
    ''' True when the SQL text contains _baseView followed by either of two decoded single
    ''' characters, or when the entity's base view equals _baseView ignoring case. With an empty
    ''' _entityName, only the text test applies.
    ''' </summary>
    Private Function IsPagingRequired(ByVal strView As String) As Boolean
        If strView.Contains(_baseView & StringLookup.Decode("ᒉ")) OrElse _
        strView.Contains(_baseView & StringLookup.Decode("ᒗ")) Then
            Return True
        End If

        If _entityName <> String.Empty Then

            ' Depends on _zalleviaApplication, which Config assigns before calling this function.
            Dim strEntity As String = Me._zalleviaApplication.GetEntityBaseView(_entityName)

            If String.Compare(strEntity, _baseView, True) = 0 Then
                Return True
            End If
        End If

        Return False
    End Function

#End Region

#Region "Digital Dashboard Customization Properties"

#End Region

#Region "Digital Dashboard Methods"

    ''' <summary>
    ''' Returns the PartID stored by Config.
    ''' </summary>
    Public ReadOnly Property ID() As Long Implements IDashboardComponent.ID
        Get
            Return Me._partId
        End Get
    End Property

    Public Property Mode() As DashboardMode Implements IDashboardComponent.Mode
        Get
            Return Me._dashboardMode
        End Get
        Set(ByVal Value As DashboardMode)
            Me._dashboardMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Config reads its caption, entity, view and paging settings from this same collection, so it
    ''' must be filled before Config runs.
    ''' </summary>
    Public ReadOnly Property Properties() As ZalleviaProperties Implements IDashboardComponent.Properties
        Get
            Return Me._appProperties
        End Get
    End Property

    ''' <summary>
    ''' Plain storage: setting State or Mode has no side effects in this class.
    ''' </summary>
    Public Property State() As ComponentState Implements IDashboardComponent.State
        Get
            Return Me._componentState
        End Get
        Set(ByVal Value As ComponentState)
            Me._componentState = Value
        End Set
    End Property
#End Region

End Class
