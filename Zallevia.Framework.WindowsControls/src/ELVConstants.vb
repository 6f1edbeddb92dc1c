' Supplies localized message text, resource keys and shared constant values for the list view
' control. Each message property or function first sets the shared culture code field and then
' calls GetResourceString. GetResourceString reads the template from this class's resource set
' and, once UserCredentials has been assigned, passes it through
' BusinessLogic.CultureUtility.GetCultureLocal with that code and the credentials. Until
' UserCredentials is set, plain resource text is returned. The formatting helpers fill the
' returned templates with String.Format, and a resource that cannot be found yields the key string
' itself.
Imports System.Resources

Public Class ELVConstants

    ''' <summary>
    ''' Built from the type, the manager looks for resources named after this class's full name in
    ''' its own assembly; it serves every lookup below.
    ''' </summary>
    Private Shared m_resourceManager As New ResourceManager(GetType(ELVConstants))
    ''' <summary>
    ''' Starts blank, so lookups made before any message member runs skip the culture step. Each
    ''' message member overwrites it with the same fixed value and nothing resets it, so later
    ''' direct GetResourceString calls also take the culture path.
    ''' </summary>
    Private Shared m_strCultureCode As String = ""
    ''' <summary>
    ''' Stays Nothing until UserCredentials is assigned, and while it is Nothing both
    ''' GetResourceString overloads skip the culture lookup.
    ''' </summary>
    Private Shared m_objCredentials As DataServices.UserCredentials

    ''' <summary>
    ''' Each key's value equals its name. Because GetResourceString returns the key whenever lookup
    ''' yields Nothing, a missing resource shows this text verbatim.
    ''' </summary>
    Public Const ELV_LOADING_EXCEPTION As String = "ELV_LOADING_EXCEPTION"
    Public Const ARGUMENT_OUT_OF_RANGE As String = "ARGUMENT_OUT_OF_RANGE"
    Public Const ELV_SQL_SELECT_EXCEPTION As String = "ELV_SQL_SELECT_EXCEPTION"
    Public Const ELV_MESSAGE_CAPTION As String = "ELV_MESSAGE_CAPTION"
    Public Const PROMPTS_REQUIRED_MESSAGE As String = "PROMPTS_REQUIRED_MESSAGE"
    Public Const PROBLEM_FINDING_SUBVIEW As String = "PROBLEM_FINDING_SUBVIEW"
    Public Const ELV_DELETE_CONFIRMATION_SINGLE As String = "ELV_DELETE_CONFIRMATION_SINGLE"
    Public Const ELV_DELETE_CONFIRMATION_MULTIPLE As String = "ELV_DELETE_CONFIRMATION_MULTIPLE"

    Public Const ELV_DELETE_CONFIRMATION_CAPTION As String = "ELV_DELETE_CONFIRMATION_CAPTION"
    Public Const ELV_DELETE_FAILED_SINGLE_RECORD_DEPENDENCIES As String = "ELV_DELETE_FAILED_SINGLE_RECORD_DEPENDENCIES"
    Public Const ELV_DELETE_FAILED_SINGLE_RECORD As String = "ELV_DELETE_FAILED_SINGLE_RECORD"

    Public Const ELV_DELETE_FAILED_CAPTION As String = "ELV_DELETE_FAILED_CAPTION"
    Public Const ELV_DELETE_DEPENDENCY_SINGLE As String = "ELV_DELETE_DEPENDENCY_SINGLE"
    Public Const ELV_DELETE_DEPENDENCY_MULTIPLE As String = "ELV_DELETE_DEPENDENCY_MULTIPLE"
    Public Const ELV_RECORDSET_QUERY_LIMIT_MESSAGE As String = "ELV_RECORDSET_QUERY_LIMIT_MESSAGE"
    Public Const ELV_RECORDSET_QUERY_LIMIT_CAPTION As String = "ELV_RECORDSET_QUERY_LIMIT_CAPTION"
    Public Const ELV_OPERATION_CANCELLED_MESSAGE As String = "ELV_OPERATION_CANCELLED_MESSAGE"
    Public Const ELV_OPERATION_CANCELLED_CAPTION As String = "ELV_OPERATION_CANCELLED_CAPTION"
    Public Const ELV_EXCEPTION_OCCURRED_MESSAGE As String = "ELV_EXCEPTION_OCCURRED_MESSAGE"
    Public Const ELV_EXCEPTION_OCCURRED_CAPTION As String = "ELV_EXCEPTION_OCCURRED_CAPTION"
    Public Const ELV_BUSY As String = "ELV_BUSY"
    Public Const ELV_CONFIGURATION_EXCEPTION_MESSAGE As String = "ELV_CONFIGURATION_EXCEPTION_MESSAGE"
    Public Const ELV_CONFIGURATION_EXCEPTION_MESSAGE_USER_CREDENTIALS As String = "ELV_CONFIGURATION_EXCEPTION_MESSAGE_USER_CREDENTIALS"
    Public Const ELV_CONFIGURATION_EXCEPTION_MESSAGE_ENTITY As String = "ELV_CONFIGURATION_EXCEPTION_MESSAGE_ENTITY"
    Public Const ELV_EDIT_EXIT_CONFIRMATION As String = "ELV_EDIT_EXIT_CONFIRMATION"
    Public Const ELV_VIEW_EXTENSION_MENU_TEXT As String = "ELV_VIEW_EXTENSION_MENU_TEXT"

    ' Keys, column names and numbers used by the list view and DeleteFailureDialog.
    Public Shared ReadOnly ELVExtendScreenWidth As String = StringLookup.Decode("ᒪᒾᒽᒸᒻᒮᒼᒲᓃᒮᒿᒲᒮᓀᓈ")
    ''' <summary>
    ''' Shared ReadOnly initializers run once, during type initialization, so StringLookup.Decode is
    ''' called before any member of this class is first used.
    ''' </summary>
    Public Shared ReadOnly ELVDelimeter As String = StringLookup.Decode("ᓈ")
    Public Shared ReadOnly ELVTrueString As String = StringLookup.Decode("ᒽᒻᒾᒮ")
    Public Shared ReadOnly ELVFalseString As String = StringLookup.Decode("ᒯᒪᒵᒼᒮ")
    Public Shared ReadOnly StartWithRecordID As String = StringLookup.Decode("ᒽᓘᓙᒻᓘᓠ")
    Public Shared ReadOnly lMessage As String = StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓎ")
    Public Shared ReadOnly lFirstPage As String = StringLookup.Decode("ᒯᓒᓛᓜᓝ")
    Public Shared ReadOnly lPreviousPage As String = StringLookup.Decode("ᒫᓊᓌᓔ")
    Public Shared ReadOnly lCurrentPage As String = StringLookup.Decode("ᒬᓞᓛᓛᓎᓗᓝᒹᓊᓐᓎ")
    Public Shared ReadOnly lNextPage As String = StringLookup.Decode("ᒷᓎᓡᓝ")
    Public Shared ReadOnly lLastPage As String = StringLookup.Decode("ᒵᓊᓜᓝ")
    Public Shared ReadOnly lTotalPages As String = StringLookup.Decode("ᒽᓘᓝᓊᓕᒹᓊᓐᓎᓜ")
    Public Shared ReadOnly lRowCount As String = StringLookup.Decode("ᒻᓎᓌᓘᓛᓍᒬᓘᓞᓗᓝ")
    Public Const Binding As String = "Binding"
    Public Const RetrievingData As String = "RetrievingData"
    Public Const maxRecordsLoaded_FMT As String = "maxRecordsLoaded_FMT"
    Public Const ResultsFromResourceFile As String = "ResultsFromResourceFile"
    Public Const Record As String = "Record"
    Public Const Records As String = "Records"
    ''' <summary>
    ''' The value is "ID", not the field name, so it matches a column or key literally called ID.
    ''' </summary>
    Public Const KeyELVRecordID As String = "ID"
    Public Const KeyELVImage As String = "KeyELVImage"
    Public Const Bit As String = "BIT"
    Public Const ELVRelIsByte As String = "BYTE[]"
    ''' <summary>
    ''' Prefix and suffix wrap another query as a derived table. For example, "SELECT A FROM T"
    ''' becomes "SELECT COUNT(*) FROM (SELECT A FROM T) AS ELVCount", which returns that query's row
    ''' count. The alias is there because SQL engines commonly require a derived table to be named.
    ''' </summary>
    Public Const CountQueryPrefix As String = "SELECT COUNT(*) FROM ("
    Public Const CountQuerySuffix As String = ") AS ELVCount"
    Public Const ELVEmptyStr As String = " "
    Public Const ELVEmptyStrSeparated As String = " - "
    Public Const iConst0 As Integer = 0
    Public Const iConst1 As Integer = 1
    Public Const iConst2 As Integer = 2
    Public Const iConst1900 As Integer = 1900
    Public Const ELVDeleteErrorsVisibleIndexColumn As String = "ELVDeleteErrorsVisibleIndexColumn"
    Public Const ELVDeleteErrorsRecordID As String = "ELVDeleteErrorsRecordID"
    Public Const ELVDeleteErrorsError As String = "ELVDeleteErrorsError"

    ''' <summary>
    ''' The value is process-wide shared state; assigning a non-Nothing value switches every later
    ''' lookup onto the culture path.
    ''' </summary>
    Public Shared Property UserCredentials() As DataServices.UserCredentials
        Get
            Return m_objCredentials
        End Get
        Set(ByVal Value As DataServices.UserCredentials)
            m_objCredentials = Value
        End Set
    End Property
    ''' <summary>
    ''' Appends each optional part after a single space, so with both flags True the result is base
    ''' + " " + credentials text + " " + entity text. The culture code is not set here, so the code
    ''' left by an earlier message member decides whether culture lookup happens.
    ''' </summary>
    Public Shared Function ELVConfigurationExceptionMessage(ByVal NoUserCredentials As Boolean, ByVal NoEntity As Boolean) As String
        Dim strMessage As String
        strMessage = GetResourceString(ELV_CONFIGURATION_EXCEPTION_MESSAGE)
        If NoUserCredentials Then
            strMessage += " " + GetResourceString(ELV_CONFIGURATION_EXCEPTION_MESSAGE_USER_CREDENTIALS)
        End If
        If NoEntity Then
            strMessage += " " + GetResourceString(ELV_CONFIGURATION_EXCEPTION_MESSAGE_ENTITY)
        End If
        Return strMessage

    End Function

    Public Shared ReadOnly Property ELVBusyMessage() As String
        Get
            ' Set before the lookup so GetResourceString takes the culture path whenever
            ' credentials exist. The members below repeat this same assignment.
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_BUSY)
        End Get
    End Property

    Public Shared ReadOnly Property ELVOperationCancelledMessage() As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_OPERATION_CANCELLED_MESSAGE)
        End Get
    End Property

    Public Shared ReadOnly Property ELVOperationCancelledCaption() As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_OPERATION_CANCELLED_CAPTION)
        End Get
    End Property

    Public Shared Function ELVExceptionOccurredMessage(ByVal ExceptionMessage As String) As String
        m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
        ' The resource template's {0} receives the exception text.
        Return String.Format(GetResourceString(ELV_EXCEPTION_OCCURRED_MESSAGE), ExceptionMessage)
    End Function
    Public Shared ReadOnly Property ELVExceptionOccurredCaption() As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_EXCEPTION_OCCURRED_CAPTION)
        End Get
    End Property

    Public Shared Function GetELVRecordsetQueryLimitMessage(ByVal iRecordLimit As Integer) As String
        m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
        ' The same limit fills both {0} and {1}; with a limit of 500, both placeholders become
        ' "500".
        Return String.Format(GetResourceString(ELV_RECORDSET_QUERY_LIMIT_MESSAGE), iRecordLimit.ToString, iRecordLimit.ToString)
    End Function
    Public Shared ReadOnly Property ELVRecordsetQueryLimitCaption() As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_RECORDSET_QUERY_LIMIT_CAPTION)
        End Get
    End Property
    Public Shared Function GetELVDeleteConfirmationMessage(ByVal DeleteCount As Integer) As String
        ' Only exactly 1 picks the singular text. Zero, negative and larger counts use the plural
        ' template; for example, 3 puts "3" into {0}.
        If DeleteCount = 1 Then
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_DELETE_CONFIRMATION_SINGLE)
        Else
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return String.Format(GetResourceString(ELVConstants.ELV_DELETE_CONFIRMATION_MULTIPLE), DeleteCount.ToString())
        End If

    End Function
    Public Shared ReadOnly Property DeleteConfirmationCaption() As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_DELETE_CONFIRMATION_CAPTION)
        End Get
    End Property
    Public Shared ReadOnly Property ELVDeleteFailedCaption() As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_DELETE_FAILED_CAPTION)
        End Get
    End Property
    Public Shared Function ELVDeleteFailedSingleRecordWithDependencies(ByVal Entity As String, ByVal RecordID As Long) As String
        m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
        ' The template receives the entity as {0} and the record ID as {1}.
        Return String.Format(GetResourceString(ELV_DELETE_FAILED_SINGLE_RECORD_DEPENDENCIES), Entity, RecordID.ToString)
    End Function
    Public Shared Function ELVDeleteFailedSingleRecord(ByVal Entity As String, ByVal RecordID As Long, ByVal ErrorString As String) As String
        m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
        ' The entity fills {0}, the record ID fills {1} and the error text fills {2}.
        Return String.Format(GetResourceString(ELV_DELETE_FAILED_SINGLE_RECORD), Entity, RecordID.ToString, ErrorString)
    End Function

    Public Shared Function ELVDeleteDependency(ByVal DependencyCount As Integer) As String
        ' A count of 1 gives the singular text and counts above 1 are formatted into the plural
        ' template. Zero or negative counts return an empty string and leave the culture code
        ' untouched.
        If DependencyCount = 1 Then
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_DELETE_DEPENDENCY_SINGLE)
        ElseIf DependencyCount > 1 Then
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return String.Format(GetResourceString(ELV_DELETE_DEPENDENCY_MULTIPLE), DependencyCount.ToString)
        Else
            Return ""
        End If
    End Function
    Public Shared ReadOnly Property ELVLoadingExceptionMessage() As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_LOADING_EXCEPTION)
        End Get
    End Property
    ''' <summary>
    ''' This read-only property takes a parameter, so callers index it with the parameter name,
    ''' which is formatted into {0}.
    ''' </summary>
    Public Shared ReadOnly Property ArgumentOutOfRangeException(ByVal Parameter As String) As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return String.Format(GetResourceString(ARGUMENT_OUT_OF_RANGE), Parameter)
        End Get
    End Property
    Public Shared ReadOnly Property evlSQLSelectExceptionMessage(ByVal SQL As String) As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return String.Format(GetResourceString(ELV_SQL_SELECT_EXCEPTION), SQL)
        End Get
    End Property
    Public Shared ReadOnly Property elvMessageCaption() As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return GetResourceString(ELV_MESSAGE_CAPTION)
        End Get
    End Property
    Public Shared ReadOnly Property elvViewExtensionMenuText(ByVal EntityDisplayName As String) As String
        Get
            m_strCultureCode = "1A6CC42B-306E-4CC6-AA8D-C4461C378CFE"
            Return String.Format(GetResourceString(ELVConstants.ELV_VIEW_EXTENSION_MENU_TEXT), EntityDisplayName)
        End Get
    End Property
    ''' <summary>
    ''' This overload formats the looked-up text with the supplied values. If the text holds a
    ''' placeholder numbered beyond the supplied values, String.Format throws FormatException.
    ''' </summary>
    Public Shared Function GetResourceString(ByVal ResourceKey As String, ByVal ParamArray FormatData() As String) As String
        Dim strMessage As String = Nothing
        ' Without credentials, strMessage stays Nothing and control falls through to the retry
        ' branch below.
        If Not IsNothing(m_objCredentials) Then
            If Not IsNothing(m_strCultureCode) AndAlso m_strCultureCode.Trim.Length > 0 Then
                ' If the culture lookup returns Nothing, the retry branch below handles it the
                ' same way as the no-credentials case.
                strMessage = BusinessLogic.CultureUtility.GetCultureLocal(m_strCultureCode, m_resourceManager.GetString(ResourceKey), m_objCredentials)
            Else
                strMessage = m_resourceManager.GetString(ResourceKey)
            End If

        End If
        If Not IsNothing(strMessage) Then
            Return String.Format(strMessage, FormatData)
        Else
            ' With a single argument, VB binds to the one-argument overload rather than recursing
            ' here, because the non-expanded form is preferred. That overload returns the raw or
            ' localized text, or the key, and the result is then formatted.
            Return String.Format(GetResourceString(ResourceKey), FormatData)
        End If
    End Function
    ''' <summary>
    ''' Returns the localized text when credentials and a culture code are set, otherwise the plain
    ''' resource text, falling back to the key.
    ''' </summary>
    Public Shared Function GetResourceString(ByVal ResourceKey As String) As String
        ' Read up front so the no-credentials path already holds the plain resource text without
        ' entering the If.
        Dim strMessage As String = m_resourceManager.GetString(ResourceKey)

        If Not IsNothing(m_objCredentials) Then

            If Not IsNothing(m_strCultureCode) AndAlso m_strCultureCode.Trim.Length > 0 Then

                ' The culture result replaces the plain text even when it is Nothing, in which
                ' case the key is returned below.
                strMessage = BusinessLogic.CultureUtility.GetCultureLocal(m_strCultureCode, m_resourceManager.GetString(ResourceKey), m_objCredentials)

            Else

                strMessage = m_resourceManager.GetString(ResourceKey)

            End If

        End If
        If Not (strMessage Is Nothing) Then
            Return strMessage
        Else
            ' Fallback for a missing entry: if "ELV_BUSY" is absent from the resources, the caller
            ' receives "ELV_BUSY".
            Return ResourceKey
        End If
    End Function


End Class
