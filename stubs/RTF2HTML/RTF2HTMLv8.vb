' Stand-in for EasyByte RTF2HTML (RTF2HTMLv8), a commercial RTF-to-HTML converter that is not served.
' The conversion is done by RtfPipe. The yes/no options are kept as the component takes them;
' LicenseKey accepts any text and checks nothing. Images are not converted (ConvertImages "no").
Imports System.Text.RegularExpressions

Namespace EasyByte

    Public Class RTF2HTMLv8

        Public Property LicenseKey As String = ""
        Public Property Generator As String = ""
        Public Property CleanRTF As String = "yes"
        Public Property CleanHTML As String = "no"
        Public Property XHTMLOutput As String = "no"
        Public Property Links As String = "yes"
        Public Property ConvertImages As String = "no"
        Public Property ImageFolder As String = ""
        Public Property ImageFormat As String = "png"
        Public Property ImageName As String = ""
        Public Property RTF_Text As String = ""
        ''' <summary>Text for ConvertPlainHTML: RTF, or plain text that is HTML-encoded.</summary>
        Public Property Plain_Text As String = ""

        ''' <summary>The HTML of the body's content, without html, head or body elements.</summary>
        Public Function ConvertNoBody() As String
            Return BodyOf(RtfPipe.Rtf.ToHtml(RTF_Text))
        End Function

        ''' <summary>A whole HTML page of Plain_Text.</summary>
        Public Function ConvertPlainHTML() As String
            Dim content As String = If(Plain_Text.TrimStart().StartsWith("{\rtf"), BodyOf(RtfPipe.Rtf.ToHtml(Plain_Text)), System.Net.WebUtility.HtmlEncode(Plain_Text).Replace(vbLf, "<br>"))
            Dim meta As String = If(String.IsNullOrEmpty(Generator), "", "<meta name=""generator"" content=""" & System.Net.WebUtility.HtmlEncode(Generator) & """>")
            Return "<html><head>" & meta & "</head><body>" & content & "</body></html>"
        End Function

        Private Shared Function BodyOf(ByVal html As String) As String
            Dim m As Match = Regex.Match(html, "<body[^>]*>(.*)</body>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Return If(m.Success, m.Groups(1).Value, html)
        End Function
    End Class

End Namespace
