''' <summary>
'''   Describes what the wizard should do after a page has been processed.
''' </summary>
Public Class WizardPageResult
    ''' <summary>
    ''' Both are created on first read of the read-only properties below, so callers never get
    ''' Nothing from them and can set members directly.
    ''' </summary>
    Private m_oUserMessageParameters As UserMessageParameters
    Private m_oDisplayEntityRecordParameters As DisplayEntityRecordParameters

    ''' <summary>
    '''   Action the wizard should take.
    ''' </summary>
    Public Result As ResultCode = ResultCode.NoPageChange

    ''' <summary>
    '''   Code of the page the wizard should go to.
    ''' </summary>
    Public GoToPageCode As String = ""

    ''' <summary>
    '''   Record object passed along with the result.
    ''' </summary>
    Public EntityGE As Object = Nothing

    ''' <summary>
    '''   Message to display to the user.
    ''' </summary>
    Public UserMessage As String = ""

    ''' <summary>
    '''   Indicates whether an entity record should be displayed.
    ''' </summary>
    Public DisplayEntityRecord As Boolean = False

    ''' <summary>
    '''   Indicates whether a message should be displayed to the user.
    ''' </summary>
    Public Property DisplayUserMessage() As Boolean
        Get
            ' This flag has no storage of its own. It is true only for the two message result
            ' codes.
            If Result <> ResultCode.DisplayUserMessage AndAlso Result <> ResultCode.FinishWizardAndDisplayUserMessage Then
                Return False
            End If
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Setting True keeps a finish: FinishWizard becomes FinishWizardAndDisplayUserMessage.
            ' Any other code is replaced by DisplayUserMessage.
            If value Then
                Select Case Result
                    Case ResultCode.FinishWizard, ResultCode.FinishWizardAndDisplayUserMessage
                        Result = ResultCode.FinishWizardAndDisplayUserMessage
                    Case Else
                        Result = ResultCode.DisplayUserMessage
                End Select
            Else
                ' Setting False removes only the message part. A finish stays FinishWizard,
                ' DisplayUserMessage falls back to NoPageChange, and any other code is left
                ' unchanged.
                Select Case Result
                    Case ResultCode.FinishWizard, ResultCode.FinishWizardAndDisplayUserMessage
                        Result = ResultCode.FinishWizard
                    Case ResultCode.DisplayUserMessage
                        Result = ResultCode.NoPageChange
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    '''   Parameters of the message to display to the user.
    ''' </summary>
    Public ReadOnly Property UserMessageParameters() As UserMessageParameters
        Get
            If m_oUserMessageParameters Is Nothing Then
                m_oUserMessageParameters = New UserMessageParameters()
            End If
            Return m_oUserMessageParameters
        End Get
    End Property

    ''' <summary>
    '''   Parameters of the entity record to display.
    ''' </summary>
    Public ReadOnly Property DisplayEntityRecordParameters() As DisplayEntityRecordParameters
        Get
            If m_oDisplayEntityRecordParameters Is Nothing Then
                m_oDisplayEntityRecordParameters = New DisplayEntityRecordParameters()
            End If
            Return m_oDisplayEntityRecordParameters
        End Get
    End Property
End Class
