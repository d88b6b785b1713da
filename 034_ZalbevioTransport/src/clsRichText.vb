' Holds formatted text as an RTF string and presents it as RTF, as plain text with HTML line
' breaks, or as HTML. Plain-text conversion in both directions goes through a short-lived
' RichTextBox that is disposed in a Finally block. HTML comes from an RTF2HTMLv8 converter that
' InitializeRTFConverter creates once per instance before use, after which ConvertToHTML tidies
' the markup with string edits.
Option Compare Text

Imports EasyByte

<Serializable(), System.Runtime.InteropServices.ComVisible(False)> Public Class clsRichText

    Private sRichText As String = String.Empty
    Private oTransparentColor As Color = Color.Transparent

    Public Property TransparentColor() As Color
        Get
            Return oTransparentColor
        End Get
        Set(ByVal value As Color)
            oTransparentColor = value
        End Set
    End Property

    Public Property RichText() As String
        Get

            Dim oRTF As RichTextBox = Nothing

            Try

                ' An empty store is replaced with the RTF of an empty RichTextBox and cached, so
                ' reads return an RTF document; when text already exists no control is created and
                ' nothing is disposed.
                If String.IsNullOrEmpty(sRichText) Then
                    oRTF = New RichTextBox()
                    oRTF.Text = String.Empty
                    sRichText = oRTF.Rtf
                End If

                Return sRichText

            Finally

                If oRTF IsNot Nothing Then
                    oRTF.Dispose()
                End If

            End Try

        End Get
        Set(ByVal value As String)
            sRichText = value
        End Set
    End Property

    ''' <summary>
    ''' PlainText is derived from the same RTF field, so it is left out of XML serialization and
    ''' only RichText carries the content.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property PlainText() As String

        Get

            Dim RichTextBox As RichTextBox = Nothing
            Dim sText As String = String.Empty

            Try

                RichTextBox = New RichTextBox()

                ' The text is then mapped to HTML breaks, CrLf before lone Lf so a pair becomes
                ' one break: "a" CrLf "b" gives "a<br />b".
                RichTextBox.Rtf = sRichText

                'Return the text.
                Return RichTextBox.Text.Replace(vbCrLf, HTML_LINE_BREAK).Replace(vbLf, HTML_LINE_BREAK) '6.3.2.4

            Finally

                '6.3.2.3
                If RichTextBox IsNot Nothing Then
                    RichTextBox.Dispose()
                End If

            End Try

        End Get
        Set(ByVal value As String)

            Dim RichTextBox As RichTextBox = Nothing

            Try

                RichTextBox = New RichTextBox()

                ' Assigning Text and reading Rtf back wraps the string in RTF with default
                ' formatting, replacing any earlier formatting; a "<br />" in the input stays
                ' literal text.
                RichTextBox.Text = value

                sRichText = RichTextBox.Rtf

            Finally

                '6.3.2.3
                If RichTextBox IsNot Nothing Then
                    RichTextBox.Dispose()
                End If

            End Try

        End Set
    End Property

    Public ReadOnly Property AsHTML() As String
        Get
            Return ConvertToHTML(False)
        End Get
    End Property

    Public ReadOnly Property AsHTML(ByVal bIncludeBody As Boolean) As String
        Get
            Return ConvertToHTML(bIncludeBody)
        End Get
    End Property

    Private Function ConvertToHTML(ByVal bIncludeBody As Boolean) As String

        'Initialize the RTF converter in case we haven't done so.
        InitializeRTFConverter()

        'Set the RTF content for the RTF converter.
        oRTFConverter.RTF_Text = sRichText

        oRTFConverter.RTF_Text = oRTFConverter.RTF_Text.Replace("\protect0 ", String.Empty)
        oRTFConverter.RTF_Text = oRTFConverter.RTF_Text.Replace("\protect ", String.Empty)

        Dim sText As String
        Dim iIndex As Integer
        Dim iNextIndex As Integer

        ' Both branches add target="_blank" to every anchor; this one also copies the cleaned RTF
        ' into Plain_Text first.
        If bIncludeBody Then

            'Finalize the base text and invoke the conversion.
            oRTFConverter.Plain_Text = oRTFConverter.RTF_Text
            sText = oRTFConverter.ConvertPlainHTML().Replace("<a href=", "<a target=" & Chr(34) & "_blank" & Chr(34) & " href=")

        Else

            'Convert it.
            sText = oRTFConverter.ConvertNoBody().Replace("<a href=", "<a target=" & Chr(34) & "_blank" & Chr(34) & " href=")

        End If

        'Now, remove the blank space between input portions as needed.
        sText = sText.Replace("</span> ", "</span>")

        ' For a real color the matching declaration is cut out by exact text: Color.FromArgb(255,
        ' 0, 0) gives Hex FF, 0 and 0, padded to "background-color: #FF0000".
        If (oTransparentColor <> Color.Transparent AndAlso Not oTransparentColor.IsEmpty) Then
            sText = Replace(sText, "background-color: #" & Hex(oTransparentColor.R).PadLeft(2, "0"c) & Hex(oTransparentColor.G).PadLeft(2, "0"c) & Hex(oTransparentColor.B).PadLeft(2, "0"c), String.Empty)
        End If

        ' CrLf goes first so a Windows line ending becomes one space, not two.
        sText = sText.Replace(vbCrLf, " ")
        sText = sText.Replace(vbCr, " ")
        sText = sText.Replace(vbLf, " ")

        ' A last "<b>" after the last "</b>" is unclosed and its three characters are dropped:
        ' "x</b> <b>" becomes "x</b> ".
        iIndex = sText.LastIndexOf("<b>", StringComparison.OrdinalIgnoreCase)
        If iIndex >= 0 Then
            iNextIndex = sText.LastIndexOf("</b>", StringComparison.OrdinalIgnoreCase)
            If iIndex > iNextIndex Then
                sText = sText.Substring(0, iIndex) & sText.Substring(iIndex + 3)
            End If
        End If

        ' Because "</span> " was collapsed before line breaks became spaces, the spaces in this
        ' 20-character sequence come from those breaks; its last occurrence is removed whole.
        iIndex = sText.LastIndexOf("</span> <br> </font>", StringComparison.OrdinalIgnoreCase)
        If iIndex >= 0 Then
            sText = sText.Substring(0, iIndex) & sText.Substring(iIndex + 20)
        End If

        Return sText.Trim

    End Function

    'The RTF-HTML converter.
    <System.NonSerialized()> Private oRTFConverter As RTF2HTMLv8
    Public Const HTML_LINE_BREAK As String = "<br />"

    Private Sub InitializeRTFConverter()

        If (oRTFConverter Is Nothing) Then

            oRTFConverter = New RTF2HTMLv8

            oRTFConverter.LicenseKey = "YOUR-RTF2HTML-LICENSE-KEY"
            oRTFConverter.Generator = My.Application.Info.AssemblyName.ToString()

            oRTFConverter.CleanRTF = "yes"
            oRTFConverter.CleanHTML = "no"
            oRTFConverter.XHTMLOutput = "no"
            oRTFConverter.Links = "yes"
            oRTFConverter.ConvertImages = "no"

            If (String.Compare(oRTFConverter.ConvertImages, "yes", True) = 0) Then
                oRTFConverter.ImageFolder = System.IO.Path.GetTempPath()
                oRTFConverter.ImageFormat = "png"
                oRTFConverter.ImageName = System.IO.Path.GetRandomFileName()
            End If

        End If


    End Sub

End Class
