Imports System.Collections.Generic
Imports System.ComponentModel
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.Web.Controls
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Zallevia.Framework.ExceptionManagement
Imports System.Web
Imports Infragistics.WebUI.UltraWebGrid
Imports System.Drawing


' THIS SHALL BE OUR WEBEXPLORER FOR NOW.
''' <summary>
''' Implementation of a view provider for Zallevia for the WebClient using an UltraWebGrid.
''' </summary>
<ToolboxData("<{0}:WebEntityListView runat=server></{0}:WebEntityListView>")> _
Public Class WebEntityListView
    Inherits WebViewPlugInBase

#Region "Private Declarations"
    Private Const FONTFAMILY As String = "font-family: Tahoma;"
    Private Const FONTSIZE As String = "font-size: small;"
    Private WithEvents m_oGrid As UltraWebGrid

    Private m_oStatusArea As Panel
    Private m_oPager As Panel
    ' TEXT PROMPTS SPECIFIC CONTROLS
    Private m_oPromptPanel As Panel
    Private m_oBoxPanel As Panel
    Private WithEvents m_oPromptButton As Button
    Private m_oPromptCancelButton As Button
    Private m_oStatusLabel As Label
    'This attribute will hold the name of the javascript wrapper function
    'that will be used for the Double-click event of the Infragistics grid.
    'It will be set in the BuildGrid sub.
    Private m_sJavaScriptWrapperFunctionName As String

#End Region
#Region "Charts Private Member Variables"

    Private WithEvents m_oRefresh As WebActiveButton
    Private WithEvents m_oDelete As WebActiveButton
    Private m_htControls As Hashtable

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The default constructor.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region "View Execution"

    Public Overrides Sub ExecuteView(ByVal ViewID As Long, ByVal ForceRefresh As Boolean, ByVal FilterSQL As String)
        LoadView(ViewID, FilterSQL)
    End Sub

    Public Overrides Sub ExecuteViewSQL(ByVal EntityID As Long, ByVal SQL As String)
        Me.EntityID = EntityID
        LoadView(SQL)
    End Sub

    Public Overrides Sub ExecuteViewSQL(ByVal SQL As String)
        LoadView(SQL)
    End Sub

    Public Overrides Function GetSelectedIDs(ByVal ElementType As System.Type) As ArrayList
        Return Nothing
    End Function

    Protected Overrides Sub InternalPrintView()
    End Sub

#End Region

#Region "Private Utility Functions"
    ''' <summary>
    ''' Called to load up a view based on the view data specified by ViewSQL
    ''' </summary>
    ''' <param name="ViewSQL">SQL for data needs to get from DB</param>
    Private Sub LoadView(ByVal ViewSQL As String)
        Me.ViewID = -1
        Me.ViewSQL = ViewSQL

        Me.EnsureChildControls()

        ' Enables delete button
        Me.m_oGrid.DisplayLayout.AllowDeleteDefault = AllowDelete.Yes

        ' check if the page is returning due to a postback or not
        If (Not Page.IsPostBack) Then
            ' first time going to page, so do the initial DB load
            BuildGrid(ViewSQL, 1, Me.m_oGrid.DisplayLayout.Pager.PageSize)
        Else
            Dim a_sKey As String, bCallback As Boolean = False, nPageIndex As Integer = 1
            ' Check if the current page index is passed or not
            ' if not then simply apply the current page index from the 
            ' form's request, which has updated values.
            ' find the page for the current grid and set that, since we are doing a super simple postback in this 
            ' case
            With Page.Request.Form()
                '#13906
                'Many postback origins cause this page load and call to build the grid if not called as a callback (i.e AJAX call)
                'In 99% of the cases, it will be false and we'll handle the paging event by postback with its associated event handler.
                'For the other 1% we could be in trouble, so we're being careful here, so hopefully we aren't getting false triggers.
                For Each a_sKey In .AllKeys
                    If a_sKey.IndexOf("ELVPagerTextBox") >= 0 Then
                        If IsNumeric(Page.Request.Form(a_sKey)) Then nPageIndex = CInt(Page.Request.Form(a_sKey))
                    ElseIf a_sKey.IndexOf("__Callback", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                        'it is a callback
                        bCallback = True
                        Exit For
                    End If
                Next a_sKey
            End With

            If Not bCallback Then
                ' Since the Page index change event was captured earlier in the Infragistics grid's behavior, hence we need
                ' to tell the grid to clear the updates (modified columns info), if any
                m_bGridBuiltInPostBack = True

                BuildGrid(Me.ViewSQL, nPageIndex, Me.m_oGrid.DisplayLayout.Pager.PageSize)
            End If

        End If
        Dim state As New ReportWizardKeyData(Page.Session)
        state.RunType = ReportWizardKeyData.ReportWizardRunType.SQL
        state.ViewSQL = Me.ViewSQL
        state.EntityID = Me.EntityID
        MyBase.Toolbar.InnerToolbarAttributes("reportWizardKey") = HttpUtility.UrlEncode(state.StoreReportInfo())
    End Sub
    ''' <summary>
    ''' Called to load up a view based on the view data specified by ViewID and some
    ''' filter SQL specified in FilterSQL
    ''' </summary>
    ''' <param name="ViewID">ID of view record for the explorer</param>
    ''' <param name="FilterSQL">Optional SQL used to filter the output</param>
    Private Sub LoadView(ByVal ViewID As Long, Optional ByVal FilterSQL As String = Nothing)
        Me.ViewID = ViewID
        Me.FilterSQL = FilterSQL

        Me.EnsureChildControls()

        ' check if the page is returning due to a postback or not
        If Not Page.IsPostBack Then
            ' first time going to page, so do the initial DB load
            If Not Me.IsPromptedView Then
                BuildGrid(Me.ViewSQL, 1, Me.m_oGrid.DisplayLayout.Pager.PageSize)
            Else
                Dim sSingleLineSQL As String = Me.ViewSQL.Replace(System.Environment.NewLine, " ")
                BuildGrid(sSingleLineSQL.Remove(sSingleLineSQL.ToUpper.IndexOf(" WHERE ")), 1, Me.m_oGrid.DisplayLayout.Pager.PageSize)

                If Page.Session(Me.m_oGrid.UniqueID + "_PROMPTEDSQL") IsNot Nothing Then
                    Page.Session.Remove(Me.m_oGrid.UniqueID + "_PROMPTEDSQL")
                End If
            End If
        Else
            Dim a_sKey As String, bCallback As Boolean = False, nPageIndex As Integer = 1
            ' Check if the current page index is passed or not
            ' if not then simply apply the current page index from the 
            ' form's request, which has updated values.
            ' find the page for the current grid and set that, since we are doing a super simple postback in this 
            ' case
            With Page.Request.Form()
                '#13906
                'Many postback origins cause this page load and call to build the grid if not called as a callback (i.e AJAX call)
                'In 99% of the cases, it will be false and we'll handle the paging event by postback with its associated event handler.
                'For the other 1% we could be in trouble, so we're being careful here, so hopefully we aren't getting false triggers.
                For Each a_sKey In .AllKeys
                    If a_sKey.IndexOf("ELVPagerTextBox") >= 0 Then
                        If IsNumeric(Page.Request.Form(a_sKey)) Then nPageIndex = CInt(Page.Request.Form(a_sKey))
                    ElseIf a_sKey.IndexOf("__Callback", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                        'it is a callback
                        bCallback = True
                        Exit For
                    End If
                Next a_sKey
            End With

            If Not bCallback Then
                ' Since the Page index change event was captured earlier in the Infragistics grid's behavior, hence we need
                ' to tell the grid to clear the updates (modified columns info), if any
                m_bGridBuiltInPostBack = True
                If Not Me.IsPromptedView Then
                    BuildGrid(Me.ViewSQL, nPageIndex, Me.m_oGrid.DisplayLayout.Pager.PageSize)
                Else
                    If Page.Session(Me.m_oGrid.UniqueID + "_PROMPTEDSQL") IsNot Nothing Then
                        Dim sPromptData As String = Page.Session(Me.m_oGrid.UniqueID + "_PROMPTEDSQL").ToString
                        BuildGrid(sPromptData, nPageIndex, Me.m_oGrid.DisplayLayout.Pager.PageSize)
                        ShowPromptsPage(False)
                    End If
                End If
            End If

        End If
        'Setting Report Wizard Info
        Dim state As New ReportWizardKeyData(Page.Session)
        state.RunType = ReportWizardKeyData.ReportWizardRunType.ViewID
        state.ViewID = Me.ViewID
        'Load Prompt Info
        If Not Me.IsPromptedView Then
            '#14741 remove prompts from toolbar actions 
            Try
                Dim SQL As New SQLStatement(Me.ViewSQL, DataAction)
                If Me.FilterSQL IsNot Nothing AndAlso Me.FilterSQL.Trim.Length > 0 Then
                    SQL.AppendFilterSQL(Me.FilterSQL)
                    state.FilterSQL = SQL.SQL
                Else
                    state.FilterSQL = ""
                End If
            Catch ex As Exception
                state.FilterSQL = ""
            End Try

        End If
        'FilterSQL may be Nothing or may be empty
        MyBase.Toolbar.InnerToolbarAttributes("reportWizardKey") = HttpUtility.UrlEncode(state.StoreReportInfo())
    End Sub

#End Region


    ''' <summary>
    ''' Override of CreateChildControls.
    ''' </summary>
    ''' <remarks>Creates the child controls for the View.  </remarks>
    Protected Overrides Sub CreateChildControls()
        Dim sJscriptName As String
        Try
            MyBase.CreateChildControls()
            Me.InitializeToolbar()

            ' Since this plug in doesnt sit on a div which has overflow set to 
            ' hidden, we need to hide the horizontal overflow of the grid 
            ' inplace of the toolbar
            Style("overflow") = "hidden"

            m_oStatusLabel = New Label
            m_oPager = New Panel
            m_oGrid = New UltraWebGrid

            If IsPromptedView Then
                Dim lPromptMessage As New Label
                Dim iNumComponents, iPanelWidthSize, iLabelMaxWidth As Integer
                m_oPromptPanel = New Panel
                m_oPromptPanel.ID = "PromptPanel"
                m_oPromptPanel.Style.Value = "height: 100%; width: 100%; position: relative; top: 24px; left: 0px;overflow: auto;font-family: Tahoma;"
                m_oPromptPanel.Controls.Add(lPromptMessage)

                m_oBoxPanel = New Panel
                m_oBoxPanel.ID = "BoxPanel"
                LoadPrompts(m_oBoxPanel, iNumComponents, iPanelWidthSize, iLabelMaxWidth)
                m_oBoxPanel.Style.Value = "LEFT: 10px; POSITION: relative; HEIGHT: " & 24 * iNumComponents + 60 & "px; font-family: Tahoma;"
                'Bug # 13839 Report prompt window border labels are cut off at 50%
                'Since we are increasing the panel width by 40 pixels in else part of condition....
                '...the width of the prompt panel need to be increased by same amount
                m_oBoxPanel.Width = iPanelWidthSize + 40
                m_oPromptPanel.Controls.Add(New System.Web.UI.HtmlControls.HtmlGenericControl("br"))
                m_oPromptPanel.Controls.Add(m_oBoxPanel)

                m_oPromptButton = New Button
                m_oPromptButton.Text = "Submit"
                m_oPromptButton.Style.Value = "position: absolute; left: " & iLabelMaxWidth & "px;  top: " & 24 * iNumComponents + 48 & "px; height: 24px; width:76px;font-family: Tahoma;"
                m_oPromptPanel.Controls.Add(m_oPromptButton)

                ' Add to Controls collection
                Me.ViewContainer.Controls.Add(Me.m_oPromptPanel)

                Me.ViewContainer.Attributes.Add("panelId", m_oPromptPanel.ClientID)

                ShowPromptsPage(True)
            End If

            Me.StatusBar.Controls.Add(m_oPager)

            m_oGrid.ID = "EntityListView"

            'Enables delete button
            m_oGrid.DisplayLayout.AllowDeleteDefault = AllowDelete.Yes
            m_oGrid.Style("overflow") = "auto"

            ' Add to Controls collection
            ViewContainer.Controls.Add(m_oGrid)
            ViewContainer.Attributes("gridId") = m_oGrid.ClientID
            ' Resize handler.  The framework will
            ' automatically fire this when the
            ' containing container resizes, allowing
            ' us to resize our own items accordingly.
            ViewContainer.Attributes("viewTypeResizeHandler") = "_elvResizeHandler"

            ' Delete button click handler is a raw aspx page, since we need to call a 
            ' custom implementation for the close method in the entity form.  If not,
            ' it will attempt to call the Save() method of the object.
            ' render the client-side function to handle this.

            sJscriptName = "_ZalleviaEntity_CUSTOM_DoDeleteRecord_"
            If Not Page.ClientScript.IsClientScriptBlockRegistered(Me.GetType, sJscriptName) Then
                ' render a custom client script function
                Dim cs As New ClientScript(sJscriptName, "function " & sJscriptName & "(oButton, oEvent) {_ELVDoDeleteRecord('" & m_oGrid.ClientID & "', '" & Me.EntityName & "'); }")
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), sJscriptName, cs.ScriptTextWithTags)
            End If
            m_oDelete.ClientSideEvents.Click = sJscriptName
            SetupClientHandlers()
            InitializeGridProperties()

            WebClientResources.Scripts.AddFormTemplateScriptToPage(Page)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Creates the client-side callback functions for handling the callback results and error handling.
    ''' </summary>
    ''' <remarks>By default the error handling simply displays an alert to the end user.</remarks>
    ''' <example>
    ''' class that derives from WebEntityListView
    ''' <code>
    ''' Protected Overrides Sub SetupClientHandlers()
    '''     ' handle cloning of a record via a client-side callback.
    '''     Dim cResult As New ClientScript
    '''     cResult.ScriptFunctionName = "_CloneEntityCallbackResult"
    '''
    '''     Dim cError As New ClientScript
    '''     cError.ScriptFunctionName = "_CloneEntityCallbackError"
    '''
    '''     ' get the GetCallbackEventReference
    '''     Dim sCBRef As String = Page.ClientScript.GetCallbackEventReference(Me, "arg", cResult.ScriptFunctionName, "context", cError.ScriptFunctionName, False)
    '''
    '''     ' get a real function name, within the page
    '''     Dim cCloneEntity As New ClientScript
    '''     cCloneEntity.ScriptFunctionName = "_RenderEntntyCloneCallback"
    '''     cCloneEntity.ScriptText = "function " & cCloneEntity.ScriptFunctionName & "(arg,context) { " & vbNewLine & sCBRef & vbNewLine & "}"
    '''
    '''     ' register this with the page 
    '''     Page.ClientScript.RegisterClientScriptBlock(Grid.GetType, cCloneEntity.ScriptFunctionName, cCloneEntity.ScriptTextWithTags)
    '''
    ''' End Sub
    ''' </code>
    ''' The string returned by .RegisterClientScriptBlock() for String Literal 2 is:<p />
    ''' String Literal 1:<br />
    ''' <pre>function _RenderEntntyCloneCallback  (arg,context) {</pre><br />
    ''' String Literal 2:<br />
    ''' <pre>WebForm_DoCallback('[Control ID]',arg,_CloneEntityCallbackResult,context,_CloneEntityCallbackError,false);</pre><br />
    ''' String Literal 3:<br />
    ''' <pre>}</pre>
    ''' 
    ''' </example>
    Protected Overridable Sub SetupClientHandlers()
        ' handle deletion of a record via a client-side callback.
        Dim cResult As New ClientScript
        cResult.ScriptFunctionName = "_DeleteCallbackResult"

        Dim cError As New ClientScript
        cError.ScriptFunctionName = "_DeleteCallbackError"

        ' get the GetCallbackEventReference
        Dim sCBRef As String = Page.ClientScript.GetCallbackEventReference(Me, "arg", cResult.ScriptFunctionName, "context", cError.ScriptFunctionName, False)

        ' get a real function name, within the page
        Dim cDelete As New ClientScript
        cDelete.ScriptFunctionName = "_DeleteCallback"
        cDelete.ScriptText = "function " & cDelete.ScriptFunctionName & "(arg,context) { " & vbNewLine & sCBRef & vbNewLine & "}"

        ' register this with the page 
        Page.ClientScript.RegisterClientScriptBlock(Me.m_oGrid.GetType, cDelete.ScriptFunctionName, cDelete.ScriptTextWithTags)
        'NOTE:  Do not append _DeleteCallback to the Toolbar button itself. It is client side code handled by _elvDeleteRecord 
        'in the WebELV.js file
    End Sub

    Protected Overrides Function OnGetCallbackResult() As String
        Return m_Result
    End Function

    Dim m_Result As String

    ''' <summary>
    ''' called to hande any callback when a context menu item is clicked on the client-side
    ''' </summary>
    ''' <param name="eventArgument">Format is Action|RecordID</param>
    ''' <remarks></remarks>
    Public Overrides Sub OnRaiseCallbackEvent(ByVal eventArgument As String)
        Dim Action As String
        Dim nPos As Integer

        Dim arRecID() As String
        Dim sRecIDList As String
        Dim sRecID As String
        Dim sDeleteMessage As String
        Dim sRecord As String
        Dim sSuccessfulRecord As String
        Dim sParentID As String
        Dim sWithDependencies As String
        Dim bActionOK As Boolean
        Dim id As Long
        Dim EntityObject As ZalleviaGenericEntityBase
        Dim oDS As EntityDependenciesBase

        Try

            nPos = InStr(eventArgument, "|")
            Action = Mid(eventArgument, 1, nPos - 1)

            Select Case Action.ToUpper()
                Case "DELETE"
                    Dim nNextPos As Integer
                    'determine the record ID
                    nNextPos = InStr((nPos + 1), eventArgument, "|")
                    sParentID = Mid(eventArgument, (nPos + 1), (nNextPos - nPos - 1))

                    ' recid=|x1|x2|x3 syntax
                    sRecIDList = Mid(eventArgument, nNextPos + 1)
                    arRecID = Nothing
                    arRecID = Split(sRecIDList, "|")

                    If Not (arRecID Is Nothing) Then
                        sDeleteMessage = ""
                        sSuccessfulRecord = ""
                        sRecord = ""
                        sWithDependencies = ""

                        For Each sRecID In arRecID
                            If IsNumeric(sRecID) Then
                                id = sRecID

                                bActionOK = True

                                EntityObject = Application.GetEntityObject(EntityName, id)
                                If Not Application.DeleteEntityRecord(sParentID, id, sDeleteMessage) Then
                                    oDS = Application.GetEntityDependencies(EntityName, id)
                                    'A dependency on this entity record in a related entity
                                    'prevents the deletion.
                                    'So display the record along with deletion error.
                                    If oDS IsNot Nothing AndAlso oDS.Count > 0 Then
                                        'This record can not be deleted due to dependencies
                                        'We will add the ID to a list and show the user all the dependent
                                        'entities.
                                        If sWithDependencies = "" Then
                                            sWithDependencies = id.ToString
                                        Else
                                            sWithDependencies += "," & id
                                        End If
                                    Else
                                        'Due to another issue record can not be deleted.
                                        If sRecord = "" Then
                                            sRecord = id.ToString
                                        Else
                                            sRecord += "," & id
                                        End If
                                    End If
                                Else
                                    If sSuccessfulRecord = "" Then
                                        sSuccessfulRecord = id.ToString
                                    Else
                                        sSuccessfulRecord += "," & id
                                    End If
                                End If
                            End If
                        Next

                        If sSuccessfulRecord <> "" Then
                            m_Result = sSuccessfulRecord & "!!Record " & sSuccessfulRecord & " deleted successfully."
                        End If
                        If sWithDependencies <> "" Then
                            If m_Result <> "" Then
                                m_Result &= System.Environment.NewLine & "0!!Record " & sWithDependencies & " can not be deleted because there are existing dependencies on this record."
                            Else
                                m_Result = "0!!Record " & sWithDependencies & " can not be deleted because there are existing dependencies on this record."
                            End If
                        End If
                        If sRecord <> "" Then
                            If m_Result <> "" Then
                                m_Result &= System.Environment.NewLine & "0!!Record " & sRecord & " can not be deleted."
                            Else
                                m_Result = "0!!Record " & sRecord & " can not be deleted."
                            End If

                        End If
                    End If
            End Select

        Catch ex As ZalleviaGenericEntityRecordNotFoundException
            ExceptionManager.Publish(ex)
            m_Result = "0!!Record No Longer Exists."
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            m_Result = "0!!Record deletion failed." & System.Environment.NewLine & ex.Message.ToString
        End Try

    End Sub

#Region "Text Prompt Methods"
    Public Sub ProcessPrompts(ByVal sSQL As String)
        Dim sModSQL As String
        Dim arPrompts(0) As Prompt
        sModSQL = GetPrompts(sSQL, arPrompts)
        setPromptInfo(arPrompts)
        MarkupSQL(sModSQL, arPrompts)
        Me.ViewSQL = sModSQL
    End Sub
    Private Function MarkupSQL(ByRef sRet As String, ByRef arPrompts() As Prompt) As Boolean
        '   this method will replace the place holder markers in the SQL with the
        '   Filter text
        Dim N As Integer
        For N = 0 To UBound(arPrompts) - 1
            Dim nPos As Integer
            nPos = InStr(sRet, "__PLACEHOLDER_" & Trim(N) & "__")
            ' Just check for the tick anywhere within the data
            If (InStr(1, Mid(sRet, nPos - 2, 2), "'") > 0) Then
                ' the prompt is within quotes, therfore we need to
                ' escape any internal ' characters
                arPrompts(N).LastValue = Replace(arPrompts(N).LastValue, "'", "''")
            Else
                ' outside quotes the text is given as a quoted literal, never as SQL
                arPrompts(N).LastValue = "'" & Replace(arPrompts(N).LastValue, "'", "''") & "'"
            End If
            sRet = sRet.Substring(0, (nPos - 1)) & arPrompts(N).LastValue & Mid(sRet, nPos + Len("__PLACEHOLDER_" & Trim(N) & "__"))
        Next
        Return True
    End Function
    Private Function InitializePrompts(ByRef arPrompts() As Prompt) As Boolean

        Try
            If UBound(arPrompts) > 0 Then
                Call SetPrompts(arPrompts)
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function GetPrompts(ByVal sSQL As String, ByRef arFilters() As Prompt) As String
        Dim nPromptIndex As Long
        Dim nThisPos As Long
        Dim nFinishPos As Long

        Dim oFilter As Prompt
        Dim sRet As String = ""

        nPromptIndex = 0


        While True
            nThisPos = 1
            Do While nThisPos < Len(sSQL)
                If InStr(CInt(nThisPos), UCase(sSQL), "<PROMPT") > 0 Then

                    ReDim Preserve arFilters((UBound(arFilters) + 1))
                    oFilter = New Prompt
                    arFilters((UBound(arFilters) - 1)) = oFilter
                    Dim nStartPos As Long

                    nStartPos = InStr(CInt(nThisPos), UCase(sSQL), "<PROMPT") + Len("<PROMPT")
                    nFinishPos = InStr(CInt(nStartPos), UCase(sSQL), "</PROMPT>")

                    Dim sTemp As String = Trim(Mid(sSQL, nStartPos, (nFinishPos - nStartPos)))
                    Dim nPos As Integer
                    nPos = 1
                    ' handles ParsePromptTag
                    ' get the data type token. 
                    oFilter.ControlType = "TEXT"
                    ParsePromptTag(oFilter, sTemp, nPos)
                    oFilter.Caption = Mid(sTemp, nPos)

                    Dim nPromptStartPos As Integer
                    nPromptStartPos = InStr(1, oFilter.Caption, "   ", vbTextCompare)

                    ' find start of filter name.

                    If nPromptStartPos > 0 Then
                        ' bug #9001 - developer prompts had extra spaces

                        ' get rid of any spaces
                        Dim nAt As Integer
                        Dim nNewPromptStartPos As Integer
                        nNewPromptStartPos = nPromptStartPos

                        For nAt = (nPromptStartPos + 3) To Len(oFilter.Caption)
                            If Mid(oFilter.Caption, nAt, 1) <> " " Then
                                nNewPromptStartPos = (nAt - 1)
                                Exit For
                            End If
                        Next

                        oFilter.Caption = oFilter.Caption.Substring(0, nPromptStartPos) & Mid(oFilter.Caption, (nNewPromptStartPos + 1))
                    End If

                    nThisPos = (nFinishPos + Len("</PROMPT>"))

                    sSQL = sSQL.Substring(0, (nStartPos - Len("<PROMPT>"))) & "__PLACEHOLDER_" & nPromptIndex & "__" & Mid(sSQL, (nFinishPos + Len("</PROMPT>")))
                    oFilter.ID = nPromptIndex
                    nPromptIndex += 1
                    GoTo NEXT_PROMPT
                ElseIf nThisPos = 1 Then
                    sRet = sSQL
                End If
                nThisPos = Len(sSQL) + 1
            Loop
            Exit While
NEXT_PROMPT:
        End While

        Return sRet
    End Function
    Private Sub ParsePromptTag(ByRef oFilter As Prompt, ByRef sTemp As String, ByRef nPos As Integer)
        Dim sWord As String
        Dim bExitLoop As Boolean
        sWord = ""

        Do While Not bExitLoop
            If GetToken(sTemp, sWord, nPos) = TOKEN_EOF Then
                bExitLoop = True
            Else
                Select Case UCase(sWord)

                    Case "DEFAULT"
                        GetToken(sTemp, sWord, nPos)
                        If sWord = "=" Then
                            oFilter.DefaultValue = ParseValue(sTemp, sWord, nPos)
                        End If
                    Case "SORTED"
                        oFilter.Sorted = True
                    Case "TOOLTIP"
                        GetToken(sTemp, sWord, nPos)
                        If sWord = "=" Then
                            oFilter.ToolTip = ParseValue(sTemp, sWord, nPos)
                        End If
                    Case "FIXEDLIST"
                        oFilter.FixedList = True
                    Case "CONTROLTYPE"
                        GetToken(sTemp, sWord, nPos)
                        If sWord = "=" Then
                            oFilter.ControlType = UCase(ParseValue(sTemp, sWord, nPos))
                        End If
                    Case "VALUELIST"
                        GetToken(sTemp, sWord, nPos)
                        If sWord = "=" Then
                            ParseValueList(sTemp, sWord, nPos, oFilter)
                        End If
                    Case ">"
                        bExitLoop = True
                End Select
            End If
        Loop
    End Sub


    Private Function GetToken(ByRef sVal As String, ByRef sWord As String, ByRef nPos As Integer) As Integer

        Dim m As Integer
        Dim sChar As String
        Dim nTempPos As Integer

        GetToken = TOKEN_EOF
        Call EatSpaces(sVal, nPos)
        For m = nPos To Len(sVal)
            sChar = Mid(sVal, m, 1)

            Select Case sChar

                Case "'"
                    For nTempPos = m + 1 To Len(sVal)
                        If Mid(sVal, nTempPos, 1) = "'" Then
                            Exit For
                        End If
                    Next

                    If nTempPos > Len(sVal) Then

                        Exit Select
                    End If

                    m = nTempPos + 1
                    GetToken = TOKEN_OK
                    Exit For
                Case " ", vbCr, vbLf, vbTab
                    GetToken = TOKEN_OK
                    Exit For
                Case ">", "<"
                    If Mid(sVal, m + 1, 1) = "=" Then
                        If m = nPos Then
                            m = m + 2
                        End If
                        GetToken = TOKEN_OK
                        Exit For
                    Else
                        If m = nPos Then
                            m = m + 1
                        End If
                        GetToken = TOKEN_OK
                        Exit For
                    End If
                Case "=", ",", "(", ")", "{", "}"
                    If m = nPos Then
                        m = m + 1
                    End If
                    GetToken = TOKEN_OK
                    Exit For

            End Select
        Next m

        sWord = Mid(sVal, nPos, m - nPos)
        If Len(sWord) > 0 Then
            GetToken = TOKEN_OK
        End If

        nPos = m
    End Function

    Private Sub EatSpaces(ByRef sVal As String, ByRef nPos As Integer)
        Dim m As Integer
        Dim sChar As String

        For m = nPos To Len(sVal)
            sChar = Mid(sVal, m, 1)
            Select Case sChar
                Case " ", vbCr, vbLf, vbTab
                Case Else
                    Exit For
            End Select
        Next m

        nPos = m
    End Sub

    Private Function ParseValue(ByRef sTemp As String, ByRef sWord As String, ByRef nPos As Integer) As String
        Dim nInitialPos As Integer
        Dim nRet As Integer

        nInitialPos = nPos
        'string valid chars
        Do
            nRet = GetToken(sTemp, sWord, nPos)
        Loop While nRet <> TOKEN_EOF And sWord <> "}"
        ParseValue = Trim(Mid(sTemp, (nInitialPos + 1), (nPos - nInitialPos - 2)))
    End Function

    Private Sub ParseValueList(ByRef sTemp As String, ByRef sWord As String, ByRef nPos As Integer, ByRef oFilter As Prompt)
        Dim nRet As Integer

        GetToken(sTemp, sWord, nPos)
        'opening paren
        If sWord = "(" Then
            Do
                oFilter.ValueList.Add(ParseValue(sTemp, sWord, nPos))
                nRet = GetToken(sTemp, sWord, nPos)
            Loop While nRet <> TOKEN_EOF And sWord <> ")"
        End If

    End Sub
    Private Sub SetPrompts(ByVal arFilters() As Prompt)

        m_alFilters = New ArrayList(arFilters)
        Do While m_alFilters.Contains(Nothing)
            m_alFilters.Remove(Nothing)
        Loop
        m_alFilters.TrimToSize()
    End Sub

    Private Sub LoadPrompts(ByRef oTextPromptsPanel As Panel, ByRef iComponentCount As Integer, ByRef iPanelWidth As Integer, ByRef iLabelWidth As Integer)

        Dim arPrompts() As Prompt
        Dim oLabel As Label
        Dim oFilter As Prompt
        Dim oTextBox As System.Web.UI.WebControls.TextBox
        Dim iLabelMaxWidth, iTBWidth, iLBHeight, N, nItemCount As Integer
        Dim nIndex As Integer = -1

        iLabelMaxWidth = 104
        iTBWidth = 176
        nItemCount = 0
        N = 0
        ReDim arPrompts(0)

        iComponentCount = 0
        Try
            Dim oListBox As ListBox
            oTextPromptsPanel.Controls.Clear()

            Dim sSQLModded As String
            sSQLModded = GetPrompts(Me.ViewSQL, arPrompts)

            InitializePrompts(arPrompts)

            For Each oFilter In m_alFilters
                If (oFilter.Caption.Length * 8) > iLabelMaxWidth Then iLabelMaxWidth = oFilter.Caption.Length * 8 + 10
            Next
            For Each oFilter In m_alFilters
                oLabel = New Label

                oLabel.Text = oFilter.Caption.Trim
                oLabel.ID = "PromptLabel" & oTextPromptsPanel.Controls.Count
                oLabel.Width = iLabelMaxWidth
                oLabel.Style.Value = "text-align: right; font-family: Tahoma;font-size: small;"

                Select Case oFilter.ControlType.Trim.ToUpper 'determine which control to use.
                    Case "TEXT", "COMBO"
                        oTextBox = New System.Web.UI.WebControls.TextBox
                        If oFilter.LastValue <> "" Then 'Existing Value
                            oTextBox.Text = oFilter.LastValue
                        Else 'New Report
                            oTextBox.Text = oFilter.DefaultValue
                        End If
                        oTextBox.ID = "PromptBox" & oTextPromptsPanel.Controls.Count
                        oTextBox.Style.Value = "width: " & iTBWidth & "px; position: relative; font-family: Tahoma;"
                        oTextBox.ToolTip = oFilter.ToolTip
                        oTextPromptsPanel.Controls.Add(oLabel)
                        oTextPromptsPanel.Controls.Add(oTextBox)
                    Case "LIST"
                        oListBox = New System.Web.UI.WebControls.ListBox
                        iLBHeight = 120
                        With oListBox

                            nIndex = -1
                            .SelectionMode = ListSelectionMode.Single
                            For Each V As String In oFilter.ValueList
                                nIndex += 1
                                .Items.Add(V)
                                If oFilter.LastValue <> "" Then
                                    If V = oFilter.LastValue Then .SelectedIndex = nIndex
                                Else
                                    If V = oFilter.DefaultValue Then
                                        .SelectedIndex = nIndex
                                    End If
                                End If
                            Next
                            .ID = "PromptBox" & oTextPromptsPanel.Controls.Count
                            .Style.Value = "height:" & iLBHeight & "px; width:" & iTBWidth + 7 & "px; font-family: Tahoma;"
                            oLabel.Height = iLBHeight - 5 ' For SQL Prompts (Usually it increases the height just for the server side control height)
                            .ToolTip = oFilter.ToolTip
                            iComponentCount = iComponentCount + 4
                        End With
                        oTextPromptsPanel.Controls.Add(oLabel)
                        oTextPromptsPanel.Controls.Add(oListBox)
                    Case "CHECK"
                        Dim oCheckBox As New System.Web.UI.WebControls.CheckBox
                        With oCheckBox
                            If oFilter.LastValue <> "" Then
                                If CBool(Val(oFilter.LastValue)) OrElse UCase(oFilter.LastValue) = "TRUE" Then
                                    .Checked = True
                                Else
                                    .Checked = False
                                End If
                            ElseIf Val(oFilter.DefaultValue.Trim()) = 1 Or oFilter.DefaultValue.Trim().ToUpper() = "TRUE" Then
                                .Checked = True
                            Else
                                .Checked = False
                            End If
                            .ID = "PromptBox" & oTextPromptsPanel.Controls.Count
                            .ToolTip = oFilter.ToolTip
                        End With
                        oTextPromptsPanel.Controls.Add(oLabel)
                        oTextPromptsPanel.Controls.Add(oCheckBox)
                    Case Else
                        Throw New Exception("Error - Control Type: " & oFilter.ControlType & " is not supported in this version.")
                End Select

            Next

            If Not Page.ClientScript.IsClientScriptIncludeRegistered(GetType(WebEntityListView), "_ELVScript") Then
                Page.ClientScript.RegisterClientScriptInclude(GetType(WebEntityListView), "_ELVScript", Page.ClientScript.GetWebResourceUrl(GetType(WebEntityListView), "Zallevia.Framework.Web.Common.WebELV.js"))
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        Finally
            iComponentCount = iComponentCount + CInt(oTextPromptsPanel.Controls.Count / 2)
        End Try
        iPanelWidth = iLabelMaxWidth + iTBWidth + 10
        iLabelWidth = iLabelMaxWidth + 10
    End Sub
    Private Sub setPromptInfo(ByRef arPrompts() As Prompt)
        Dim ctrl_ID As String
        Dim nCtr As Integer
        nCtr = 0
        Try
            Dim oFilter As Prompt
            For Each oFilter In m_alFilters
                Try
                    If Not oFilter Is Nothing Then
                        Select Case oFilter.ControlType.Trim.ToUpper
                            Case "TEXT", "COMBO"
                                ctrl_ID = m_oBoxPanel.Controls.Item(nCtr).ID 'Private sub variables for better run-time errors
                                Dim oTextBox As System.Web.UI.WebControls.TextBox
                                oTextBox = m_oBoxPanel.Controls.Item(nCtr * 2 + 1)
                                arPrompts(nCtr).LastValue = oTextBox.Text
                            Case "LIST"
                                ctrl_ID = m_oBoxPanel.Controls.Item(nCtr).ID
                                Dim oListBox As ListBox
                                oListBox = m_oBoxPanel.Controls.Item(nCtr * 2 + 1)
                                If oListBox.SelectedIndex >= 0 Then
                                    arPrompts(nCtr).LastValue = oListBox.SelectedItem.Value
                                Else
                                    arPrompts(nCtr).LastValue = "" 'BUG FIX NUMBER 5920
                                End If
                            Case "CHECK"
                                ctrl_ID = m_oBoxPanel.Controls.Item(nCtr).ID
                                Dim oCheckBox As System.Web.UI.WebControls.CheckBox
                                oCheckBox = m_oBoxPanel.Controls.Item(nCtr * 2 + 1)
                                If oCheckBox.Checked Then
                                    arPrompts(nCtr).LastValue = "1"
                                Else
                                    arPrompts(nCtr).LastValue = "0"
                                End If
                        End Select
                    End If
                Catch ex As System.Exception
                    If oFilter Is Nothing Then
                        Throw
                    End If
                End Try
                nCtr += 1
            Next
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Exit Sub
        End Try
    End Sub

    Protected Overridable Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oPromptButton.Click
        Dim state As New ReportWizardKeyData(Page.Session)
        ShowPromptsPage(False)
        ProcessPrompts(Me.ViewSQL)
        Page.Session.Add(Me.m_oGrid.UniqueID + "_PROMPTEDSQL", Me.ViewSQL)
        BuildGrid(Me.ViewSQL, 1, Me.m_oGrid.DisplayLayout.Pager.PageSize)
        state.RunType = ReportWizardKeyData.ReportWizardRunType.SQL
        state.ViewSQL = Me.ViewSQL
        state.EntityID = Me.EntityID
        state.ViewID = Me.ViewID
        state.FilterSQL = Me.FilterSQL
        MyBase.Toolbar.InnerToolbarAttributes("reportWizardKey") = HttpUtility.UrlEncode(state.StoreReportInfo())
    End Sub
#End Region
#Region "Show/Hide Toolbar Items"
    Private Sub ShowPromptsPage(ByVal bShowPrompts As Boolean)
        m_oPromptPanel.Visible = bShowPrompts
        m_oGrid.Visible = Not (bShowPrompts)
        MyBase.Toolbar.ToolbarItem("REPORTWIZARD").Visible = Not (bShowPrompts)
        MyBase.Toolbar.ToolbarItem("DELETE").Visible = Not (bShowPrompts)
        MyBase.Toolbar.ToolbarItem("REFRESH").Visible = Not (bShowPrompts)
    End Sub
#End Region

#Region "Grid Events"

    Private Sub m_oGrid_ColumnMove(ByVal sender As System.Object, ByVal e As ColumnEventArgs) Handles m_oGrid.ColumnMove
        Try
            ' you cannot assume that the sequence numbers in the DB match the actual positions of the columns 
            ' on the grid.  We need to find the object so you can set the new sequence.
            If Me.ViewID > 0 Then
                Dim EntityObj As ZalleviaGenericEntityBase
                EntityObj = Application.GetEntityObject("Views", Me.ViewID)
                If Not EntityObj Is Nothing Then

                    Dim iIndex As Integer = 0
                    ' Find the element whose BaseColumnname is e.Column.BaseColumnName,
                    ' then issue the subtype modification call
                    For Each EntityObject As ZalleviaGenericEntityBase In EntityObj.SubTypes("ViewFields")
                        If String.Compare(EntityObject.GetValue("FieldName").ToString.Trim, e.Column.BaseColumnName, True) = 0 Then
                            ' Column should be moved to e.Column.Index
                            EntityObj.SubTypes("ViewFields").MoveObject(iIndex, e.Column.Index, ZalleviaMoveObjectOptions.None)
                            Exit For
                        End If
                        iIndex += 1
                    Next

                    If Not EntityObj.Save(False) Then
                        e.Cancel = True
                    End If
                End If
            End If
            If Me.IsPromptedView Then
                Dim sPromptData As String = Page.Session(Me.m_oGrid.UniqueID + "_PROMPTEDSQL").ToString
                BuildGrid(sPromptData, Me.m_oGrid.DisplayLayout.Pager.CurrentPageIndex, Me.m_oGrid.DisplayLayout.Pager.PageSize)
                Me.m_oGrid.Visible = True
            Else
                BuildGrid(Me.ViewSQL, Me.m_oGrid.DisplayLayout.Pager.CurrentPageIndex, Me.m_oGrid.DisplayLayout.Pager.PageSize)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub HandleGridColumnSizeChange(ByVal sender As Object, ByVal e As ColumnEventArgs)
        Try
            If ViewID > 0 Then
                Dim EntityObj As ZalleviaGenericEntityBase
                EntityObj = Application.GetEntityObject("Views", ViewID)
                If EntityObj IsNot Nothing Then

                    ' Find the element whose BaseColumnname is e.Column.BaseColumnName,
                    ' then issue the subtype modification call
                    For Each EntityObject As ZalleviaGenericEntityBase In EntityObj.SubTypes("ViewFields")
                        If String.Compare(EntityObject.GetValue("FieldName").ToString.Trim, e.Column.BaseColumnName, True) = 0 Then
                            ' Column size has been changed by user. Store it in DB
                            EntityObject.SetValue("Width", CType(e.Data, System.Web.UI.WebControls.Unit).Value)
                            Exit For
                        End If
                    Next

                    If Not EntityObj.Save(False) Then
                        e.Cancel = True
                    End If
                End If
            End If
            If Me.IsPromptedView Then
                Dim sPromptData As String = Page.Session(Me.m_oGrid.UniqueID + "_PROMPTEDSQL").ToString
                BuildGrid(sPromptData, Me.m_oGrid.DisplayLayout.Pager.CurrentPageIndex, Me.m_oGrid.DisplayLayout.Pager.PageSize)
                Me.m_oGrid.Visible = True
            Else
                BuildGrid(Me.ViewSQL, Me.m_oGrid.DisplayLayout.Pager.CurrentPageIndex, Me.m_oGrid.DisplayLayout.Pager.PageSize)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub m_oGrid_InitializeDataSource(ByVal sender As System.Object, ByVal e As UltraGridEventArgs) Handles m_oGrid.InitializeDataSource
        Try
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub
    Dim m_bGridBuiltInPostBack As Boolean = False
    Protected Overridable Sub OnGridPageIndexChanged(ByVal sender As Object, ByVal e As PageEventArgs) Handles m_oGrid.PageIndexChanged
        If Not Me.m_bGridBuiltInPostBack Then
            If Me.IsPromptedView Then
                Dim sPromptData As String = Page.Session(Me.m_oGrid.UniqueID + "_PROMPTEDSQL").ToString
                BuildGrid(sPromptData, e.NewPageIndex, Me.m_oGrid.DisplayLayout.Pager.PageSize)
                ShowPromptsPage(False)
            Else
                BuildGrid(Me.ViewSQL, e.NewPageIndex, Me.m_oGrid.DisplayLayout.Pager.PageSize)
            End If
        End If
    End Sub

#End Region

#Region "Views and Grid Support"

    Public Enum ColumnSortDirection
        None = 0
        Ascending = 1
        Descending = 2
    End Enum

    Public Class ColumnSort
        Public FieldName As String
        Public SortDirection As ColumnSortDirection
    End Class

    Public Overridable Function GetColumnSorts() As List(Of ColumnSort)

        Dim sSQL As String
        Dim dt As DataTable
        Dim c As ColumnSort
        Dim oReturn As List(Of ColumnSort)
        Try
            '#14630 - changed to explicit schema reference since viewsorts may not be in the same db
            sSQL = "SELECT FieldName,SortOrder FROM " & Me.Application.GetEntityBaseDatabase("Views") & "..vwViewSorts WHERE ViewID=" & Me.ViewInfo.ViewID & " ORDER BY Sequence"

            dt = Me.DataAction.GetDataTable(sSQL, Zallevia.Framework.DataServices.IZalleviaDataAction.DSLCacheSetting.UseCache)
            If Not dt Is Nothing Then

                oReturn = New List(Of ColumnSort)
                Dim r As DataRow
                For Each r In dt.Rows
                    c = New ColumnSort
                    c.FieldName = r("FieldName").ToString.Trim
                    If Val(r("SortOrder")) = 0 Then
                        c.SortDirection = ColumnSortDirection.Ascending
                    Else
                        c.SortDirection = ColumnSortDirection.Descending
                    End If
                    oReturn.Add(c)
                Next
                Return oReturn
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try

    End Function

    Protected Overridable Sub FormatColumn(ByVal Col As UltraGridColumn, ByVal viewField As Zallevia.Framework.Application.ViewField)
        Try
            With viewField
                Select Case .TextAlignment
                    Case ViewFieldAlignment.Center
                        Col.CellStyle.HorizontalAlign = HorizontalAlign.Center
                    Case ViewFieldAlignment.Left
                        Col.CellStyle.HorizontalAlign = HorizontalAlign.Left
                    Case ViewFieldAlignment.Right
                        Col.CellStyle.HorizontalAlign = HorizontalAlign.Right
                End Select
                Col.CellStyle.ForeColor = .TextColor
                Col.CellStyle.BackColor = .BackColor
                Col.CellStyle.Font.Name = .FontName
                Col.CellStyle.Font.Size = System.Web.UI.WebControls.FontUnit.Point(.FontSize)
                Col.CellStyle.Font.Bold = .FontBold
                Col.CellStyle.Font.Italic = .FontItalic
                Col.CellStyle.Font.Underline = .FontUnderline
                Col.CellStyle.BorderColor = .BorderColor
                Col.CellStyle.BorderWidth = .BorderWidth
                Select Case .BorderStyle
                    Case 0
                        Col.CellStyle.BorderStyle = BorderStyle.NotSet
                    Case 8
                        Col.CellStyle.BorderStyle = BorderStyle.Dotted
                    Case 3
                        Col.CellStyle.BorderStyle = BorderStyle.[Double]
                    Case 7
                        Col.CellStyle.BorderStyle = BorderStyle.Inset
                    Case 2
                        Col.CellStyle.BorderStyle = BorderStyle.Solid
                    Case 6
                        Col.CellStyle.BorderStyle = BorderStyle.Groove
                    Case 5
                        Col.CellStyle.BorderStyle = BorderStyle.Outset
                    Case 1
                        Col.CellStyle.BorderStyle = BorderStyle.None
                    Case 4
                        Col.CellStyle.BorderStyle = BorderStyle.Ridge
                End Select
            End With
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

    End Sub

    ' won't handle grouping, etc
    Protected Overridable Function BuildGrid(ByVal ViewSQL As String, ByVal PageIndex As Integer, ByVal PageSize As Integer) As Boolean
        Try
            Dim dt As DataTable
            Dim lTotal As Long
            Dim SQL As New SQLStatement(ViewSQL, DataAction)

            ' Ensure the Current Page index is valid (Bug - 101)
            If (PageIndex <= 0) Then PageIndex = 1

            If Me.FilterSQL IsNot Nothing AndAlso Me.FilterSQL.Trim.Length > 0 Then
                SQL.AppendFilterSQL(Me.FilterSQL)
            End If

            Dim sSQL As String = SQL.GetPageSQL(PageIndex, PageSize)
            dt = Me.DataAction.GetDataTable(sSQL, 120, DataServices.IZalleviaDataAction.DSLCacheSetting.UseCache)

            ' fix for 4929 - make sure we remove the rownumber column if it was left in the datatable
            If (dt.Columns.IndexOf("RowNumber_x") >= 0) Then
                dt.Columns.Remove("RowNumber_x")
            End If

            'The data retrieval part is at the top of the function
            '1] To supress the control from showing up if there is an error in the SQL
            '2] To start the Action dialog resize before this time intensive code is ran.

            ' Use a variable to hold JavaScript wrapper function for the DBL-CLICK event
            m_sJavaScriptWrapperFunctionName = "_Zallevia_ELV_OpenRecord_" & Me.ClientID
            ' Add the script to the page
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebEntityListView), "_ZALLEVIA_ELV_OpenEntityRowWrapper_" & Me.ClientID, WebControlUtility.GetOpenEntityRecordWrapper(m_sJavaScriptWrapperFunctionName, EntityName, "displayEntityRecord"))

            Me.m_oGrid.DisplayLayout.ClientSideEvents.DblClickHandler = m_sJavaScriptWrapperFunctionName

            Me.m_oGrid.Columns.Clear()
            Me.m_oGrid.Clear()

            Me.m_oGrid.DataSource = dt
            Me.m_oGrid.DataBind()

            If Me.ViewInfo IsNot Nothing Then
                BuildViewIDGrid()
            Else
                BuildSQLViewGrid()
            End If

            lTotal = 0
            If (PageIndex = 1) And (dt.Rows.Count < PageSize) Then
                lTotal = dt.Rows.Count
                Me.m_oGrid.DisplayLayout.Pager.PageCount = 1
            Else
                Dim sCountSQL As String
                Dim oRowCount As Object
                Dim nPageCount As Integer
                ' figure out how many rows would be returned - we can do this by 
                ' executing the SQL for the base view and do a count against it.
                ' the SQLStatement object handles cleaning up the SQL statement to execute a select count statement in this case
                'Bug 4842.
                '1. Get total row count
                sCountSQL = SQL.GetRowCountSQL
                oRowCount = Me.DataAction.ExecuteScalar(sCountSQL, 120, DataServices.IZalleviaDataAction.DSLCacheSetting.UseCache)
                If IsNumeric(oRowCount) Then
                    lTotal = CType(oRowCount, Long)
                End If

                'Re-calculate the number of pages since the total number of records
                'obtained above may be different from earlier calculated number.
                nPageCount = CInt(lTotal \ PageSize)
                ''Added for ResetPage
                If (lTotal \ PageSize) > 0 Then
                    nPageCount += 1
                End If
                Me.m_oGrid.DisplayLayout.Pager.PageCount = 1 + (lTotal - 1) \ PageSize
            End If
            If Not (Me.IsPromptedView) OrElse (Page.IsPostBack) Then SetupPager(lTotal, PageIndex)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Me.m_oGrid.Visible = False
            Me.ErrorLabel.Visible = True
            Me.ErrorLabel.Text = "<pre>" & HttpUtility.HtmlEncode(ex.Message) & "<hr></pre>"
        End Try
    End Function
    Protected Overridable Sub BuildSQLViewGrid()
        Try
            RemoveHandler Me.m_oGrid.ColumnSizeChange, AddressOf HandleGridColumnSizeChange
            ' Dynamic SQL.  No way to make columns disppear, so we'll make them hidden instead
            For Each Col As UltraGridColumn In Me.m_oGrid.Columns
                If String.Compare(Col.BaseColumnName, "__RowNumber", True) = 0 OrElse _
                  String.Compare(Col.BaseColumnName, "RowNumber_x", True) = 0 Then
                    ' Hide this one
                    Col.Hidden = True
                End If
            Next
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles building of the grid to support views based on DB Views.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub BuildViewIDGrid()
        Try

            AddHandler Me.m_oGrid.ColumnSizeChange, AddressOf HandleGridColumnSizeChange

            If Me.ViewInfo.CustomFormatting Then
                With Me.m_oGrid.DisplayLayout
                    If Me.ViewInfo.CustomFormatting Then
                        .RowAlternateStyleDefault.BackColor = Me.ViewInfo.AlternateRowBackColor
                    Else
                        .RowAlternateStyleDefault.BackColor = Me.ViewInfo.RowBackColor
                    End If
                    With .RowStyleDefault
                        .ForeColor = Me.ViewInfo.TextColor
                        .BackColor = Me.ViewInfo.RowBackColor
                        .Font.Name = Me.ViewInfo.FontName
                        .Font.Size = System.Web.UI.WebControls.FontUnit.Point(Me.ViewInfo.FontSize)
                        .Font.Bold = Me.ViewInfo.FontBold
                        .Font.Underline = Me.ViewInfo.FontUnderline
                        .Font.Italic = Me.ViewInfo.FontItalic
                    End With
                End With
            End If

            Me.m_oGrid.DisplayLayout.RowStyleDefault.Height = System.Web.UI.WebControls.Unit.Pixel(Me.ViewInfo.RowHeight)

            ' Will we be supporting row lines in views?  How do we generate the SQL statement for lines on each column,
            ' using a pass-through SQL?

            ' Check each column for the field if it exists in the Views record returned.
            For Each Col As UltraGridColumn In Me.m_oGrid.Columns
                If Me.ViewInfo.ViewFields.IndexOf(Col.BaseColumnName) >= 0 Then
                    Dim vf As ViewField
                    vf = Me.ViewInfo.ViewFields(Col.BaseColumnName)

                    Col.DataType = vf.SQLDataType
                    Col.Width = System.Web.UI.WebControls.Unit.Pixel(vf.Width)
                    Col.Key = vf.FieldName
                    Col.Header.Caption = vf.DisplayName
                    Col.Header.Title = vf.DisplayName
                    Col.BaseColumnName = vf.FieldName
                    Col.CellStyle.TextOverflow = TextOverflow.Ellipsis
                    'adjust default alignment for numeric and date fields.
                    'Date fields - Left
                    'Numeric fields - Right
                    'Everything else - Left

                    Select Case vf.ZalleviaFieldType
                        Case ZalleviaDataFieldType.adDate
                            Col.CellStyle.HorizontalAlign = HorizontalAlign.Left
                        Case ZalleviaDataFieldType.adText
                            Col.CellStyle.HorizontalAlign = HorizontalAlign.Left
                        Case ZalleviaDataFieldType.adNumeric
                            Col.CellStyle.HorizontalAlign = HorizontalAlign.Right
                    End Select

                    If Me.ViewInfo.CustomFormatting Then
                        If Me.ViewInfo.FieldLevelFormatting Then
                            FormatColumn(Col, Me.ViewInfo.ViewFields(Col.BaseColumnName))
                        End If
                    End If

                    Select Case vf.SQLDataType.Trim.ToLower
                        Case "text", "ntext"
                            ' text fields cannot be sorted
                            Col.SortIndicator = SortIndicator.Disabled
                    End Select
                    vf = Nothing
                    Col.Hidden = False
                Else
                    Col.Hidden = True
                End If
            Next

            ' Add sort information for view sort
            Dim lcs As List(Of ColumnSort)

            lcs = GetColumnSorts()

            If Not lcs Is Nothing Then
                Dim c As ColumnSort
                For Each c In lcs
                    If Me.m_oGrid.Columns.IndexOf(c.FieldName) >= 0 Then
                        With Me.m_oGrid.Columns.FromKey(c.FieldName)
                            Select Case c.SortDirection
                                Case ColumnSortDirection.Ascending
                                    .SortIndicator = SortIndicator.Ascending
                                Case ColumnSortDirection.Descending
                                    .SortIndicator = SortIndicator.Descending
                            End Select
                        End With
                    End If
                Next
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub


#End Region

#Region "Viewer Related Support"

    Protected Overridable Sub SetupPager(ByVal TotalRows As Long, ByVal CurrentPageIndex As Integer)
        Dim imgFirst, imgPrev, imgNext, imgLast As System.Web.UI.WebControls.Image
        Dim txtPage As TextBox

        If Not Page.ClientScript.IsClientScriptIncludeRegistered(GetType(WebEntityListView), "_ELVScript") Then
            Page.ClientScript.RegisterClientScriptInclude(GetType(WebEntityListView), "_ELVScript", Page.ClientScript.GetWebResourceUrl(GetType(WebEntityListView), "Zallevia.Framework.Web.Common.WebELV.js"))
        End If

        If Me.FindControl("imgFirst") Is Nothing Then                  ' Add Pager Panel

            With m_oStatusLabel
                .Style("text-align") = "right"
                .Font.Name = "Verdana"
                .Font.Size = System.Web.UI.WebControls.FontUnit.Point(8)
                .Text = TotalRows.ToString & " Rows, " & Me.m_oGrid.DisplayLayout.Pager.PageCount & " Page(s)"
            End With

            With m_oPager
                .Style("padding") = "2px"
                .Style("vertical-align") = "top"

                imgFirst = New System.Web.UI.WebControls.Image
                With imgFirst
                    .ImageAlign = ImageAlign.AbsMiddle
                    .ID = "imgFirst"
                    .ImageUrl = Page.ClientScript.GetWebResourceUrl(GetType(WebEntityListView), "Zallevia.Framework.Web.Common.first.gif")
                    .AlternateText = "Go To First Page"
                    .ToolTip = .AlternateText
                    .BackColor = System.Drawing.Color.White
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.Solid
                    .BorderWidth = 1
                    .BorderColor = System.Drawing.Color.Gray
                    .Style("padding") = "4px"
                    .Style("cursor") = "hand"
                    m_oPager.Controls.Add(imgFirst)
                    .Attributes.Add("onmouseover", .ClientID & ".style.borderColor='Blue';")
                    .Attributes.Add("onmouseout", .ClientID & ".style.borderColor='Gray';")
                End With

                imgPrev = New System.Web.UI.WebControls.Image
                With imgPrev
                    .BackColor = System.Drawing.Color.White
                    .ImageAlign = ImageAlign.AbsMiddle
                    .ImageUrl = Page.ClientScript.GetWebResourceUrl(GetType(WebEntityListView), "Zallevia.Framework.Web.Common.prev.gif")
                    .AlternateText = "Go To Previous Page"
                    .ToolTip = .AlternateText
                    .Style("padding") = "4px"
                    .Style("cursor") = "hand"
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.Solid
                    .BorderWidth = 1
                    .BorderColor = System.Drawing.Color.Gray
                    m_oPager.Controls.Add(imgPrev)

                    .Attributes.Add("onmouseover", .ClientID & ".style.borderColor='Blue';")
                    .Attributes.Add("onmouseout", .ClientID & ".style.borderColor='Gray';")
                End With

                txtPage = New TextBox
                With txtPage
                    .ID = "ELVPagerTextBox"
                    .Width = Unit.Pixel(30)
                    .Height = Unit.Pixel(13)
                    .Font.Name = "Verdana"
                    .Font.Size = System.Web.UI.WebControls.FontUnit.Point(8)
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.Solid
                    .BorderWidth = 1
                    .BorderColor = System.Drawing.Color.Gray
                    m_oPager.Controls.Add(txtPage)

                    .Attributes.Add("onmouseover", .ClientID & ".style.borderColor='Blue';")
                    .Attributes.Add("onmouseout", .ClientID & ".style.borderColor='Gray';")
                End With

                imgNext = New System.Web.UI.WebControls.Image
                With imgNext
                    .ImageAlign = ImageAlign.AbsMiddle
                    .BackColor = System.Drawing.Color.White
                    .ImageUrl = Page.ClientScript.GetWebResourceUrl(GetType(WebEntityListView), "Zallevia.Framework.Web.Common.next.gif")
                    .AlternateText = "Go To Next Page"
                    .ToolTip = .AlternateText
                    .Style("padding") = "4px"
                    .Style("cursor") = "hand"
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.Solid
                    .BorderWidth = 1
                    .BorderColor = System.Drawing.Color.Gray
                    m_oPager.Controls.Add(imgNext)

                    .Attributes.Add("onmouseover", .ClientID & ".style.borderColor='Blue';")
                    .Attributes.Add("onmouseout", .ClientID & ".style.borderColor='Gray';")
                End With

                imgLast = New System.Web.UI.WebControls.Image
                With imgLast
                    .BackColor = System.Drawing.Color.White
                    .ImageAlign = ImageAlign.AbsMiddle
                    .ImageUrl = Page.ClientScript.GetWebResourceUrl(GetType(WebEntityListView), "Zallevia.Framework.Web.Common.last.GIF")
                    .AlternateText = "Go To Last Page"
                    .ToolTip = .AlternateText
                    .Style("padding") = "4px"
                    .Style("cursor") = "hand"
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.Solid
                    .BorderWidth = 1
                    .BorderColor = System.Drawing.Color.Gray
                    m_oPager.Controls.Add(imgLast)

                    .Attributes.Add("onmouseover", .ClientID & ".style.borderColor='Blue';")
                    .Attributes.Add("onmouseout", .ClientID & ".style.borderColor='Gray';")
                End With

                'obtain the client-side script for inline javascript
                'this shouldn't transmit, so we will need to add it to the onclick
                'event for each button
                imgFirst.Attributes("onclick") = "setGridPage('" & m_oGrid.ClientID & "',1," & txtPage.ClientID & "," & imgFirst.ClientID & "," & imgPrev.ClientID & "," & imgNext.ClientID & "," & imgLast.ClientID & ")"
                imgPrev.Attributes("onclick") = "moveGridPage('" & m_oGrid.ClientID & "',-1," & txtPage.ClientID & "," & imgFirst.ClientID & "," & imgPrev.ClientID & "," & imgNext.ClientID & "," & imgLast.ClientID & ")"
                imgNext.Attributes("onclick") = "moveGridPage('" & m_oGrid.ClientID & "',1," & txtPage.ClientID & "," & imgFirst.ClientID & "," & imgPrev.ClientID & "," & imgNext.ClientID & "," & imgLast.ClientID & ")"
                imgLast.Attributes("onclick") = "goToLastGridPage('" & m_oGrid.ClientID & "'," & txtPage.ClientID & "," & imgFirst.ClientID & "," & imgPrev.ClientID & "," & imgNext.ClientID & "," & imgLast.ClientID & ")"
                txtPage.Attributes("onblur") = "gridPageToTextBox('" & m_oGrid.ClientID & "'," & txtPage.ClientID & "," & imgFirst.ClientID & "," & imgPrev.ClientID & "," & imgNext.ClientID & "," & imgLast.ClientID & ")"
                'always use the current page index
                txtPage.Text = CurrentPageIndex.ToString

                txtPage.ToolTip = "Current Page of " & Me.m_oGrid.DisplayLayout.Pager.PageCount & " Total Page(s)"

                m_oStatusLabel.Style("padding-left") = "2px"
                m_oPager.Controls.Add(m_oStatusLabel)
            End With

            If Me.m_oGrid.DisplayLayout.Pager.PageCount > 1 Then
                txtPage.Enabled = True
            Else
                txtPage.Enabled = False
            End If

            imgNext.Enabled = txtPage.Enabled
            imgPrev.Enabled = txtPage.Enabled
            imgFirst.Enabled = txtPage.Enabled
            imgLast.Enabled = txtPage.Enabled
            Me.m_oGrid.DisplayLayout.Pager.CurrentPageIndex = CurrentPageIndex
        End If

    End Sub
#End Region

#Region "Toolbar Initialization"

    Protected Overridable Sub InitializeToolbar()
        Try
            With MyBase.Toolbar
                ' Populate a new toolbar object and add it to the specified toolbar.

                .Width = Unit.Percentage(100)


                Dim WebGlobal As Global.WebGlobal

                WebGlobal = Me.Context.ApplicationInstance


                ' new is shared to the ribbon
                With .AddToolbarItem("NEW", "New Record", WebClientResources.Images.NewIconURL(Me.Page), Nothing, "_ELVDoNewRecord", False)
                    If Not (Me.EntityName Is Nothing OrElse Me.EntityName.Length = 0) Then
                        If WebGlobal.Exclusions.ContainsExclusion(Me.EntityName) Then
                            If WebGlobal.Exclusions.Entity(Me.EntityName).ViewOnly OrElse WebGlobal.Exclusions.Entity(Me.EntityName).ExcludeCreate Then
                                .Enabled = False
                                .DisabledAppearance.Image.Url = WebClientResources.Images.NewDisabledIconURL(Me.Page)
                            End If
                        End If
                    End If
                End With

                m_oDelete = .AddToolbarItem("Delete", "Delete Record(s)", WebClientResources.Images.DeleteIconURL(Me.Page), Nothing, "_ELVDoDeleteRecord", False)
                If Not (Me.EntityName Is Nothing OrElse Me.EntityName.Length = 0) Then
                    If WebGlobal.Exclusions.ContainsExclusion(Me.EntityName) Then
                        If WebGlobal.Exclusions.Entity(Me.EntityName).ViewOnly OrElse WebGlobal.Exclusions.Entity(Me.EntityName).ExcludeDelete Then
                            m_oDelete.Enabled = False
                            m_oDelete.DisabledAppearance.Image.Url = WebClientResources.Images.DeleteDisabledIconURL(Me.Page)
                        End If
                    End If
                End If
                Dim sIcon As String
                WebFind.AddFindScriptToPage(Me.Page)
                sIcon = WebClientResources.Images.FindIconURL(Me.Page)
                .AddToolbarItem("FIND", "Find...", sIcon, Nothing, "_ELVDisplayFindItems", False)

                sIcon = Me.Page.ClientScript.GetWebResourceUrl(Me.GetType(), "Zallevia.Framework.Web.Common.ReportWizard.GIF")
                .AddToolbarItem("REPORTWIZARD", "Report Wizard", sIcon, Nothing, "_ELVDoReportWizard", False)

                sIcon = WebClientResources.Images.RefreshIconURL(Me.Page)
                If Not (Me.IsPromptedView) Then
                    m_oRefresh = .AddToolbarItem("REFRESH", "Refresh View", sIcon, Nothing, "_refreshELVView", False)
                Else
                    m_oRefresh = .AddToolbarItem("REFRESH", "Refresh View", sIcon, Nothing, "_refreshPromptedELVView", False)
                End If

            End With
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Protected Overridable Sub InitializeGridProperties()

        With Me.m_oGrid
            .BackColor = System.Drawing.Color.White
            .Height = Unit.Percentage(75)
            .Width = Unit.Percentage(100)
            .CellPadding = 1

            ' Added the attributes so the grid can auto-size width and height
            .Attributes("fillWidth") = "true"
            .Attributes("fillWidthMargin") = "30"
            .Attributes("fillHeight") = "true"
            .Attributes("fillHeightMargin") = "30"

            ' these two will fix a bug in Netscape 7 - otherwise, the bars will be stick after resize
            .Attributes("fillAutoAddChildrenFillTags") = "true"
            .Attributes("fillIgnoreChildren") = "true"
            .Browser = BrowserLevel.Xml

            With .DisplayLayout
                .ScrollBar = ScrollBar.NotSet
                .ScrollBarView = ScrollBarView.Default
                .LoadOnDemand = LoadOnDemand.Xml  'bug 3376.
                .EnableInternalRowsManagement = False

                .RowHeightDefault = Unit.Pixel(17)

                ' we will set these via code, so they are turned off in the designer
                .SelectTypeRowDefault = SelectType.Single
                .SelectTypeColDefault = SelectType.Single
                .SelectTypeCellDefault = SelectType.None
                .AllowAddNewDefault = AllowAddNew.No
                .AllowColSizingDefault = AllowSizing.Free
                .StationaryMargins = StationaryMargins.HeaderAndFooter
                Me.m_oGrid.DisplayLayout.AllowColumnMovingDefault = AllowColumnMoving.None
                Me.m_oGrid.DisplayLayout.AllowSortingDefault = AllowSorting.Yes
                .HeaderClickActionDefault = HeaderClickAction.NotSet
                .CellClickActionDefault = CellClickAction.RowSelect
                .RowSizingDefault = AllowSizing.Free

                .ClientSideEvents.KeyDownHandler = "KeyDown"

                With .Pager
                    .AllowCustomPaging = True
                    .AllowPaging = True
                    .PageSize = 25
                    .StyleMode = PagerStyleMode.CustomLabels
                End With

                With .FooterStyleDefault
                    .BackColor = System.Drawing.Color.LightGray
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.Solid
                    .BorderWidth = Unit.Pixel(1)
                    With .BorderDetails
                        .ColorLeft = System.Drawing.Color.White
                        .ColorTop = System.Drawing.Color.White
                        .WidthLeft = Unit.Pixel(1)
                        .WidthTop = Unit.Pixel(1)
                    End With
                End With

                With .RowStyleDefault
                    .Cursor = Infragistics.WebUI.Shared.Cursors.Hand
                    .BorderColor = System.Drawing.Color.Gray
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.Solid
                    .BorderWidth = Unit.Pixel(1)
                    .BackColor = System.Drawing.Color.White
                    With .BorderDetails
                        .ColorLeft = System.Drawing.Color.White
                        .ColorTop = System.Drawing.Color.White
                    End With
                    .Padding.Left = Unit.Pixel(3)
                End With

                With .SelectedRowStyleDefault
                    .Cursor = Infragistics.WebUI.Shared.Cursors.Hand
                    .BackColor = System.Drawing.Color.FromArgb(190, 202, 152)
                End With

                With .HeaderStyleDefault
                    .Cursor = Infragistics.WebUI.Shared.Cursors.Hand
                    .BackColor = Color.LightGray
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.Outset
                    .BorderWidth = Unit.Pixel(1)
                    .HorizontalAlign = HorizontalAlign.Left
                End With

                With .EditCellStyleDefault
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.None
                    .BorderWidth = Unit.Pixel(0)
                End With

                With .RowAlternateStyleDefault
                    .BackColor = Color.White
                End With

                With .FrameStyle
                    .BorderStyle = System.Web.UI.WebControls.BorderStyle.Inset
                    .BorderWidth = Unit.Pixel(1)
                    .Font.Name = "Verdana"
                    .Font.Size = System.Web.UI.WebControls.FontUnit.Point(8)
                End With
            End With
            .Bands.Clear()
            .Bands.Add(New Infragistics.WebUI.UltraWebGrid.UltraGridBand())

            With .Bands(0)
                .DataKeyField = "ID"
                .SelectedRowStyle.BackColor = Color.FromArgb(202, 211, 228)
                .SelectedRowStyle.BorderDetails.ColorBottom = System.Drawing.Color.Gray
                .SelectTypeRow = SelectType.Extended
                .AddNewRow.View = AddNewRowView.NotSet
                .AddNewRow.Visible = AddNewRowVisible.No
            End With
        End With

    End Sub

#End Region

    Private Sub m_oGrid_SortColumn(ByVal sender As System.Object, ByVal e As SortColumnEventArgs) Handles m_oGrid.SortColumn
        Try
            Me.m_oGrid.DisplayLayout.Pager.CurrentPageIndex = 0
            Dim col As UltraGridColumn = Me.m_oGrid.Columns(e.ColumnNo)
            Dim SortColName As String = col.BaseColumnName
            ' we need to modify the sort order assuming that individual sorting is turned on.
            ' Allow multi-sorting would require more work.
            Dim EntityObj As ZalleviaGenericEntityBase
            EntityObj = Me.Application.GetEntityObject("Views", Me.ViewID)
            If EntityObj.SubTypes("ViewSorts").Count = 1 AndAlso String.Compare(EntityObj.SubTypes("ViewSorts").Item(0).GetValue("FieldName").ToString.Trim, SortColName, True) = 0 Then
                With EntityObj.SubTypes("ViewSorts").Item(0)
                    If Val(.GetValue("Sortorder")) = 0 Then
                        .SetValue("SortOrder", 1)
                    Else
                        .SetValue("SortOrder", 0)
                    End If
                End With
            Else
                EntityObj.SubTypes("ViewSorts").Clear()
                ' New Sort
                With EntityObj.SubTypes("ViewSorts").Add()
                    .SetValue("FieldName", SortColName)
                    .SetValue("SortOrder", 0)
                End With
            End If
            If EntityObj.Save(False) Then
                ' Post back via ajax to get sorting.
                LoadView(EntityObj.RecordID, Me.FilterSQL)
            Else
                e.Cancel = True
            End If
            col = Nothing
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' failed to modify the sort for the column
            e.Cancel = True
        End Try
    End Sub

    ' task holder for customizable views
    Private m_alFilters As ArrayList

#Region "Prompt Constants"
    Private Const TOKEN_OK As Integer = 1
    Private Const TOKEN_EOF As Integer = 0
#End Region
#Region "Prompt Classes"
    Private Class Prompt
        Friend ID As Long
        Friend Name As String
        Friend Caption As String
        Friend ControlType As String
        Friend DefaultValue As String
        Friend DataType As Integer
        Friend LastValue As String
        Friend FixedList As Boolean
        Friend ToolTip As String
        Friend Sorted As Boolean

        Private m_alValueList As New ArrayList(5)

        Friend Function ValueList() As ArrayList
            Return m_alValueList
        End Function
    End Class
#End Region
#Region "Charts Support"
    Private Sub m_oRefresh_Click(ByVal sender As Object, ByVal e As Infragistics.WebUI.WebDataInput.ButtonEventArgs) Handles m_oRefresh.Click
        If IsPromptedView Then
            Me.ViewSQL = CStr(Page.Session(Me.m_oGrid.UniqueID + "_PROMPTEDSQL"))
        End If
        BuildGrid(Me.ViewSQL, 1, Me.m_oGrid.DisplayLayout.Pager.PageSize)
    End Sub

#End Region
End Class
