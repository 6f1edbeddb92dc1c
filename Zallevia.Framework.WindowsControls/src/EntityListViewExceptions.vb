' Defines the serializable exceptions raised by the entity list view, with EntityListViewException
' as the base of the other three. The base passes its message, error number, severity and inner
' exception straight to BaseApplicationException. The subclasses take context such as the SQL text
' or the credentials and entity ID, and get their message text from ELVConstants. Every class
' keeps a protected SerializationInfo constructor so instances can be rebuilt when deserialized.
Imports System.Runtime.Serialization
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

<Serializable()> _
Public Class EntityListViewException
    Inherits BaseApplicationException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String)
        MyBase.New(ErrorNumber, Severity, Message)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal Inner As Exception)
        MyBase.New(ErrorNumber, Severity, Message, Inner)
    End Sub

    ''' <summary>
    ''' Together with the Serializable attribute, this constructor lets the runtime rebuild the
    ''' exception from serialized data.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class elvLoadingException
    Inherits EntityListViewException

    Public Sub New()
        MyBase.New(ELVConstants.ELVLoadingExceptionMessage)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class elvConfigurationException
    Inherits EntityListViewException

    Public Sub New(ByVal UserCredentials As UserCredentials, ByVal EntityID As Long)
        ' Two flags go to ELVConstants: whether credentials are missing, and whether EntityID is
        ' zero or negative. For example, EntityID 0 with valid credentials gives (False, True).
        MyBase.New(ELVConstants.ELVConfigurationExceptionMessage(UserCredentials Is Nothing, EntityID <= 0))
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class elvSQLSelectException
    Inherits EntityListViewException

    Public Sub New(ByVal SQL As String)
        ' The failing SQL text is handed to ELVConstants, which builds the message from it.
        MyBase.New(ELVConstants.evlSQLSelectExceptionMessage(SQL))
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String)
        MyBase.New(ErrorNumber, Severity, Message)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal Inner As Exception)
        MyBase.New(ErrorNumber, Severity, Message, Inner)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
