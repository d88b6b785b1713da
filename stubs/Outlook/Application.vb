' Stand-in for the desktop mail client's automation object (ProgId "Outlook.Application"), a host
' program that is not on this machine: it holds the members the suite calls (CreateItem, and the
' mail item's To, Subject, BodyFormat, HTMLBody, Attachments.Add, Display and Send). Display and
' Send write the message with its attachments as one .eml file (MIME) into the folder named by
' REMARK_MAIL_FOLDER (else the temporary folder) and print where; Display's file is marked unsent,
' so a mail program opens it as a draft.
Imports System.Runtime.InteropServices

Namespace Outlook

    <ComVisible(True), ProgId("Outlook.Application")>
    Public Class Application

        ''' <summary>A new mail item (the suite asks for item type 0, olMailItem).</summary>
        Public Function CreateItem(ByVal itemType As Integer) As MailItem
            Return New MailItem()
        End Function

    End Class

    <ComVisible(True)>
    Public Class MailItem

        ''' <summary>Recipients separated by ";", as the client takes them.</summary>
        Public Property [To] As String
        Public Property Subject As String
        ''' <summary>1 plain, 2 HTML, 3 rich text; the suite sets 2 and the body goes out as HTML.</summary>
        Public Property BodyFormat As Integer
        Public Property HTMLBody As String
        Public ReadOnly Property Attachments As New Attachments()

        ''' <summary>Opens the message for the user to edit: written as an unsent draft.</summary>
        Public Sub Display()
            Console.WriteLine("Mail client: message to " & [To] & " opened as draft " & Save(True))
        End Sub

        Public Sub Send()
            Console.WriteLine("Mail client: message to " & [To] & " sent as " & Save(False))
        End Sub

        Private Function Save(ByVal draft As Boolean) As String
            Dim sFolder As String = Environment.GetEnvironmentVariable("REMARK_MAIL_FOLDER")
            If String.IsNullOrEmpty(sFolder) Then sFolder = Path.GetTempPath()
            Directory.CreateDirectory(sFolder)
            Dim sFile As String = Path.Combine(sFolder, "message-" & Guid.NewGuid().ToString("N") & ".eml")
            Dim sBoundary As String = "----=_Part_" & Guid.NewGuid().ToString("N")
            Dim sb As New StringBuilder()
            sb.Append("Date: ").Append(DateTime.Now.ToString("ddd, dd MMM yyyy HH:mm:ss ", Globalization.CultureInfo.InvariantCulture)).Append(DateTime.Now.ToString("zzz").Replace(":", "")).Append(vbCrLf)
            sb.Append("To: ").Append(String.Join(", ", If([To], "").Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s <> ""))).Append(vbCrLf)
            sb.Append("Subject: ").Append(EncodeHeader(If(Subject, ""))).Append(vbCrLf)
            If draft Then sb.Append("X-Unsent: 1").Append(vbCrLf)
            sb.Append("MIME-Version: 1.0").Append(vbCrLf)
            sb.Append("Content-Type: multipart/mixed; boundary=""").Append(sBoundary).Append("""").Append(vbCrLf).Append(vbCrLf)
            sb.Append("--").Append(sBoundary).Append(vbCrLf)
            sb.Append("Content-Type: text/html; charset=utf-8").Append(vbCrLf)
            sb.Append("Content-Transfer-Encoding: 8bit").Append(vbCrLf).Append(vbCrLf)
            sb.Append(HTMLBody).Append(vbCrLf)
            For Each oAttachment In Attachments.Items
                sb.Append("--").Append(sBoundary).Append(vbCrLf)
                sb.Append("Content-Type: application/octet-stream; name=""").Append(EncodeHeader(oAttachment.Key)).Append("""").Append(vbCrLf)
                sb.Append("Content-Transfer-Encoding: base64").Append(vbCrLf)
                sb.Append("Content-Disposition: attachment; filename=""").Append(EncodeHeader(oAttachment.Key)).Append("""").Append(vbCrLf).Append(vbCrLf)
                sb.Append(Convert.ToBase64String(oAttachment.Value, Base64FormattingOptions.InsertLineBreaks)).Append(vbCrLf)
            Next
            sb.Append("--").Append(sBoundary).Append("--").Append(vbCrLf)
            File.WriteAllText(sFile, sb.ToString(), New UTF8Encoding(False))
            Return sFile
        End Function

        ' Text outside ASCII (or holding quotes) goes as an RFC 2047 encoded word.
        Private Shared Function EncodeHeader(ByVal text As String) As String
            If text.All(Function(c) c >= " "c AndAlso c <= "~"c AndAlso c <> """"c) Then Return text
            Return "=?utf-8?B?" & Convert.ToBase64String(Encoding.UTF8.GetBytes(text)) & "?="
        End Function

    End Class

    <ComVisible(True)>
    Public Class Attachments

        ''' <summary>File name and contents of each attachment, read when it is added.</summary>
        Friend ReadOnly Items As New List(Of KeyValuePair(Of String, Byte()))

        ''' <summary>The file is copied into the item now, as the client does: it may be gone by Send.</summary>
        Public Sub Add(ByVal source As String)
            Items.Add(New KeyValuePair(Of String, Byte())(Path.GetFileName(source), File.ReadAllBytes(source)))
        End Sub

    End Class

End Namespace
