' A small working replacement for the framework's messaging contracts, written for this project from
' the list view's calls. The implementations are named by the "Messages" and "Message Systems" metadata.
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.Messaging.Enumerations

Namespace Messaging.Enumerations

  ''' <summary>What a message is about: the selected records of a page, one record, or neither.</summary>
  Public Enum MessageSystemSourceType
    Page
    Entity
    Other
  End Enum

End Namespace

Namespace Messaging

  ''' <summary>The dialog that composes a message about an entity's records.</summary>
  Public Interface IMessageGUI2
    Sub Config(app As ZalleviaApplication)
    ''' <summary>The message source configured for the entity; not positive when it has none.</summary>
    Function ShowMessageSources(entityID As Long) As Long
    Sub ShowDialog(owner As Form, messageEntityID As Long, messageSourceID As Long, sourceType As MessageSystemSourceType,
                   recordID As Long, viewID As Integer, viewSQL As String, listID As Integer, selectedIDs As String)
  End Interface

  ''' <summary>Sends a message (e-mail) through one message system, logged as a record of the queue entity.</summary>
  Public Interface IMessageSystem
    Sub Config(app As ZalleviaApplication, messageRecord As ZalleviaGenericEntityBase)
    ''' <summary>priority is a System.Web.Mail.MailPriority, attachments System.Web.Mail.MailAttachment values.</summary>
    Sub SendMessage(toList As String, ccList As String, bccList As String, subject As String, body As String, htmlBody As String,
                    priority As Object, from As String, replyTo As String, sender As String, attachments As Object())
  End Interface

  Public Class MessagingException
    Inherits Exception

    Public Sub New(message As String)
      MyBase.New(message)
    End Sub
  End Class

End Namespace
