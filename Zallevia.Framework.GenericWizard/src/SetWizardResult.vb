' A pipeline component that copies values from its Properties collection into a WizardPageResult
' object, which the caller places in that same collection under "WizardPageResult" before Run is
' called. Config keeps the application object, and the caller fills Properties. Run reads the
' result code, the message settings, the record display settings, the target page code and
' EntityGE into that result object. Run returns "4" once the values are copied, and "1" when there
' is no result object or when any step throws.
Imports Zallevia.Framework.BusinessLogic.ProcessPipeline
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement


''' <summary>
'''   SetWizardResult allow us to define how the wizard will be controlled.
''' </summary>
''' <remarks>
'''   IProcessComponent defines a custom process pipeline object that will be executed as part of a wizard page.
''' </remarks>
Public Class SetWizardResult
    Implements IProcessComponent

    ''' <summary>
    ''' The application object is only stored here; Run does not use it.
    ''' </summary>
    Private m_app As ZalleviaApplication
    ''' <summary>
    '''   Entry point for the ZalleviaProcessFlowEngine
    ''' </summary>
    Public Sub Config(ByVal ApplicationObject As ZalleviaApplication) Implements IProcessComponent.Config
        m_app = ApplicationObject
    End Sub

    Private m_oProperties As New ZalleviaProperties
    ''' <summary>
    '''   The properties to use with the WizardElement object.
    ''' </summary>
    Public ReadOnly Property Properties() As Zallevia.Framework.Application.ZalleviaProperties Implements IProcessComponent.Properties
        Get
            Return m_oProperties
        End Get
    End Property

    ''' <summary>
    '''      This is the actual engine of the class.
    ''' </summary>
    ''' <returns>A result code indicating whether the wizard page result could be set.</returns>
    Public Function Run() As String Implements IProcessComponent.Run
        Try
            Dim oWizardResult As WizardPageResult = CType(Properties.GetProperty("WizardPageResult"), WizardPageResult)
            If oWizardResult IsNot Nothing Then 'Enterprise level properties that had to be set in advance.

                ' "Result" is required: a missing or empty value parses as an empty name, which
                ' throws, so Run returns "1". Quotes are stripped and case is ignored, so a value
                ' of "finishwizard" with its quotes maps to FinishWizard.
                oWizardResult.Result = CType([Enum].Parse(GetType(ResultCode), Trim(CStr(Properties.GetProperty("Result"))).Replace("""", ""), True), ResultCode)

                If Properties.GetProperty("DisplayUserMessage") IsNot Nothing Then
                    ' This must come after Result is set, because the setter folds the flag into
                    ' Result. For example, with Result FinishWizard and True, Result becomes
                    ' FinishWizardAndDisplayUserMessage.
                    oWizardResult.DisplayUserMessage = CType(Properties.GetProperty("DisplayUserMessage"), Boolean)
                End If
                If Properties.GetProperty("UserMessage") IsNot Nothing Then
                    ' The text is kept both in the parameters and in the flat UserMessage field.
                    oWizardResult.UserMessageParameters.Message = CType(Properties.GetProperty("UserMessage"), String)
                    oWizardResult.UserMessage = oWizardResult.UserMessageParameters.Message
                End If
                ' Convert.ToString turns a missing caption into an empty string, so Caption is
                ' always overwritten.
                oWizardResult.UserMessageParameters.Caption = Convert.ToString(Properties.GetProperty("UserMessage.Caption"))
                If Not String.IsNullOrEmpty(CType(Properties.GetProperty("UserMessage.MessageBoxStyle"), String)) Then
                    ' The parse is case-sensitive here, unlike the Result parse. A name with no
                    ' match throws, so Run returns "1".
                    oWizardResult.UserMessageParameters.MessageBoxStyle = CType([Enum].Parse(GetType(UserMessageBoxStyle), Convert.ToString(Properties("UserMessage.MessageBoxStyle"))), UserMessageBoxStyle)
                End If
                If Properties.GetProperty("UserMessage.MessageBoxIcon") IsNot Nothing Then
                    oWizardResult.UserMessageParameters.MessageBoxIcon = CType([Enum].Parse(GetType(UserMessageBoxIcon), Convert.ToString(Properties("UserMessage.MessageBoxIcon"))), UserMessageBoxIcon)
                End If
                If Properties.GetProperty("DisplayEntityRecord") IsNot Nothing Then
                    oWizardResult.DisplayEntityRecord = Convert.ToBoolean(Properties.GetProperty("DisplayEntityRecord"))
                    oWizardResult.DisplayEntityRecordParameters.Entity = Convert.ToString(Properties.GetProperty("DisplayEntityRecord.Entity"))
                    ' A missing or non-numeric RecordID leaves the default 0 in place.
                    If IsNumeric(Properties.GetProperty("DisplayEntityRecord.RecordID")) Then
                        oWizardResult.DisplayEntityRecordParameters.RecordID = CType(Properties.GetProperty("DisplayEntityRecord.RecordID"), Long)
                    End If
                    If Properties.GetProperty("DisplayEntityRecord.EntityGE.UseEntityGE") IsNot Nothing Then
                        oWizardResult.DisplayEntityRecordParameters.UseEntityGE = CType(Properties.GetProperty("DisplayEntityRecord.EntityGE.UseEntityGE"), Boolean)
                        ' When the record object is used, its EntityName and RecordID replace the
                        ' Entity and RecordID values read above.
                        If oWizardResult.DisplayEntityRecordParameters.UseEntityGE AndAlso Properties.GetProperty("EntityGE") IsNot Nothing Then
                            oWizardResult.DisplayEntityRecordParameters.EntityGE = CType(Properties.GetProperty("EntityGE"), ZalleviaGenericEntityBase)
                            oWizardResult.DisplayEntityRecordParameters.Entity = oWizardResult.DisplayEntityRecordParameters.EntityGE.EntityName
                            oWizardResult.DisplayEntityRecordParameters.RecordID = oWizardResult.DisplayEntityRecordParameters.EntityGE.RecordID
                        End If
                    End If
                End If
                ' Convert.ToString yields an empty string for a missing code, so Trim cannot fail
                ' on Nothing.
                oWizardResult.GoToPageCode = Convert.ToString(Properties.GetProperty("GoToPageCode")).Trim()
                ' This is assigned even when DisplayEntityRecord is absent, and becomes Nothing if
                ' no EntityGE was supplied.
                oWizardResult.EntityGE = Properties.GetProperty("EntityGE")
                Return "4"
            Else
                Return "1"
            End If
        Catch ex As Exception
            ' The exception is published and not rethrown, so the pipeline only sees the "1" code.
            ExceptionManager.Publish(ex)
            Return "1"
        End Try
    End Function



End Class
