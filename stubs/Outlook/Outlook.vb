' Small working stand-in for Microsoft.Office.Interop.Outlook, written for this project from its callers in 003: Display() writes the mail as a .eml file.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Interface Application
        Function CreateItem(ItemType As OlItemType) As Object
    End Interface

    Public Class ApplicationClass
        Implements Application

        Public Function CreateItem(ItemType As OlItemType) As Object Implements Application.CreateItem
            Return New DraftMail()
        End Function
    End Class

    Public Interface Attachments
        Function Add(Source As Object) As Object
    End Interface

    Public Interface MailItem
        ReadOnly Property Attachments As Attachments
        Sub Display()
    End Interface

    ''' <summary>A new mail; attachments are read when added, since callers delete the file right after.</summary>
    Friend Class DraftMail
        Implements MailItem, Attachments
        Private ReadOnly _files As New List(Of KeyValuePair(Of String, Byte()))

        Public ReadOnly Property Attachments As Attachments Implements MailItem.Attachments
            Get
                Return Me
            End Get
        End Property

        Public Function Add(Source As Object) As Object Implements Attachments.Add
            Dim src As String = CStr(Source)
            _files.Add(New KeyValuePair(Of String, Byte())(Path.GetFileName(src), File.ReadAllBytes(src)))
            ' Returns Nothing, whereas Outlook's Attachments.Add returns the new Attachment
            ' object.
            Return Nothing
        End Function

        ''' <summary>Writes the mail (MIME, attachments base64) into the folder named by the MailDropFolder setting, else the temp folder.</summary>
        Public Sub Display() Implements MailItem.Display
            Dim folder As String = ConfigurationManager.AppSettings("MailDropFolder")
            If String.IsNullOrWhiteSpace(folder) Then folder = Path.GetTempPath()
            Directory.CreateDirectory(folder)
            Dim target As String = Path.Combine(folder, "mail-" & DateTime.Now.ToString("yyyyMMdd-HHmmss-") & Guid.NewGuid().ToString("N").Substring(0, 8) & ".eml")
            Dim boundary As String = "=_part_" & Guid.NewGuid().ToString("N")
            Dim sb As New StringBuilder()
            sb.Append("X-Unsent: 1" & vbCrLf & "Date: " & DateTime.UtcNow.ToString("r") & vbCrLf & "Subject: " & vbCrLf & "MIME-Version: 1.0" & vbCrLf)
            sb.Append("Content-Type: multipart/mixed; boundary=""" & boundary & """" & vbCrLf & vbCrLf)
            sb.Append("--" & boundary & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf & vbCrLf & vbCrLf)
            For Each f As KeyValuePair(Of String, Byte()) In _files
                sb.Append("--" & boundary & vbCrLf & "Content-Type: application/octet-stream; name=""" & f.Key & """" & vbCrLf)
                sb.Append("Content-Transfer-Encoding: base64" & vbCrLf & "Content-Disposition: attachment; filename=""" & f.Key & """" & vbCrLf & vbCrLf)
                sb.Append(Convert.ToBase64String(f.Value, Base64FormattingOptions.InsertLineBreaks) & vbCrLf)
            Next
            sb.Append("--" & boundary & "--" & vbCrLf)
            File.WriteAllText(target, sb.ToString(), New UTF8Encoding(False))
            Console.WriteLine("Mail written to " & target)
            Trace.WriteLine("Mail written to " & target)
        End Sub
    End Class
End Namespace
