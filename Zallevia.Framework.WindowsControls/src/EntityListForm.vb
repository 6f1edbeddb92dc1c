Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic

''' <summary>
''' Form to host instance of EntityListView control. Often used for testing ELV.
''' </summary>
''' <remarks></remarks>
Partial Friend Class EntityListForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private m_UserCredentials As UserCredentials

    ''' <summary>
    ''' Application level message object that listens for the Logout message in the message dispatcher
    ''' </summary>
    ''' <remarks></remarks>
    Dim WithEvents m_UnloadMessageObject As ZalleviaMessage

    ''' <summary>
    ''' Message coordinator for the application that is used to dispatch Logout messages to the form
    ''' </summary>
    ''' <remarks></remarks>
    Private m_App As ZalleviaApplication
    ''' <summary>
    ''' Any exception, including ones raised by the control, is published here and not rethrown.
    ''' Callers therefore get no failure signal.
    ''' </summary>
    Public Sub OpenView(ByVal LngID As Long, ByVal lngEntityID As Long, ByVal UserCredentials As UserCredentials)
        Try
            Me.elvView.UserCredentials = UserCredentials
            Me.elvView.ViewID = LngID
            Me.elvView.EntityID = lngEntityID
            Me.Text = Me.elvView.EntityName
            Me.elvView.ExecuteView(LngID)

            ' The logout listener is created only once per form. Later calls reuse it, and m_App
            ' keeps the credentials from the first call.
            If (m_UnloadMessageObject Is Nothing) Then
                If (m_App Is Nothing) Then
                    m_App = New ZalleviaApplication(UserCredentials)
                End If
                m_UnloadMessageObject = New ZalleviaMessage
                m_UnloadMessageObject.AddFilter(ZalleviaMessage.ZalleviaMessagingConstants.LOGOUT)

                'register the Application Logout message with the Default Message coordinator
                m_App.GlobalMessageCoordinator.RegisterListener(m_UnloadMessageObject)
            End If

        Catch ex As Exception
            ' handle Exception within the form in an appropriate manner
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Public Sub OpenViewSql(ByVal strSQL As String, ByVal lngEntityID As Long, ByVal UserCredentials As UserCredentials)
        ' Delegates with an empty DefaultPermittedViews.
        OpenViewSql(strSQL, lngEntityID, UserCredentials, "")
    End Sub
    Public Sub OpenViewSql(ByVal strSQL As String, ByVal lngEntityID As Long, ByVal UserCredentials As UserCredentials, ByVal DefaultPermittedViews As String)
        Try
            Me.elvView.UserCredentials = UserCredentials
            ' The base view is set from the entity before the SQL runs, so EntityName can be read
            ' for the caption.
            Me.elvView.SetEntityBaseView(lngEntityID, DefaultPermittedViews)
            Me.Text = Me.elvView.EntityName
            Me.elvView.ExecuteViewSQL(strSQL, True)
            ' Synchronous is turned off only after ExecuteViewSQL has returned, so this first
            ' execution is not affected by it.
            Me.elvView.Synchronous = False


            ' if the Unload Message object was not created yet, then create it and set it up
            If (m_UnloadMessageObject Is Nothing) Then
                If (m_App Is Nothing) Then
                    m_App = New ZalleviaApplication(UserCredentials)
                End If
                m_UnloadMessageObject = New ZalleviaMessage
                m_UnloadMessageObject.AddFilter(ZalleviaMessage.ZalleviaMessagingConstants.LOGOUT)

                'register the Application Logout message with the Default Message coordinator
                m_App.GlobalMessageCoordinator.RegisterListener(m_UnloadMessageObject)
            End If
        Catch ex As Exception
            ' handle Exception within the form in an appropriate manner
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Public Sub SetCaption(ByVal Value As String)
        elvView.Caption = Value
    End Sub

    ''' <summary>
    ''' Reads the Image field of the given record; no icon is built from it.
    ''' </summary>
    ''' <param name="LngRecordID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEntityIcon(ByVal LngRecordID As Long) As System.Drawing.Icon
        ' Without credentials no query is possible, and Nothing is returned.
        If elvView.UserCredentials Is Nothing Then Exit Function
        Dim strSQL As String = elvView.UserCredentials.EntitiesDatabase & "..vwActions WHERE ID=" & LngRecordID
        Dim daAction As DataAction = New DataAction(elvView.UserCredentials)
        ' Rows(0) throws when no vwActions row has this ID.
        Dim strImage As String = CStr(daAction.GetDataTable(strSQL).Rows(0).Item("Image"))
        If Not strImage Is Nothing AndAlso strImage.Length > 0 Then
        End If
        Return Nothing
    End Function


    Private Sub EntityListForm_Closing(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles Me.Closing

    End Sub

    ''' <summary>
    ''' Checks for the Application Level Logout message from being processed
    ''' </summary>
    ''' <param name="MessageName"></param>
    ''' <param name="MessageValue"></param>
    ''' <remarks></remarks>
    Private Sub AppLogOutRequest(ByVal MessageName As String, ByVal MessageValue As String) Handles m_UnloadMessageObject.MessageReceived
        ' The message value, not the name, is matched. Both sides are upper-cased, so the match
        ' ignores case.
        Select Case UCase(MessageValue)
            Case UCase(ZalleviaMessage.ZalleviaMessagingConstants.LOGOUT)
                Me.Close()

        End Select
    End Sub

    ''' <summary>
    ''' Handle the form being destroyed, to unregister this form from the application level message
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UnregisterLogoutMsg(ByVal sender As Object, ByVal e As EventArgs) Handles Me.HandleDestroyed
        ' Unregistering stops the coordinator from raising events on a destroyed form. Clearing
        ' the field means a second HandleDestroyed does nothing, and the next OpenView creates and
        ' registers a fresh listener.
        If Not m_UnloadMessageObject Is Nothing AndAlso Not m_App Is Nothing Then
            m_App.GlobalMessageCoordinator.UnRegisterListener(m_UnloadMessageObject)
            m_UnloadMessageObject = Nothing
        End If
    End Sub
End Class
