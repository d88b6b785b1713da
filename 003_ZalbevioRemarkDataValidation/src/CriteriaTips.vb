' Shows a tips window whose text comes from a resource string, with criteria operators, value
' keywords and today's date filled into its placeholders. On load, SetMarkdownTip renders that
' text into the rich text box using a small markup. Closing only hides the form, so the rendered
' text is kept, and the view scrolls back to the top whenever the form is hidden.
Imports System.Drawing

Public Class CriteriaTips
    Private Sub CriteriaTips_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.SetMarkdownTip()
        LabelKeepOpenTip.Font = New Font(LabelKeepOpenTip.Font.Name, 11)
    End Sub

    ''' <summary>
    ''' Formats the resource text, then appends it one character at a time at the caret, switching
    ''' the selection font as markup characters are met.
    ''' </summary>
    Private Sub SetMarkdownTip()
        Try
            RichTextBoxTip.SuspendLayout()

            ' Set before the bold and italic fonts are built so that they inherit the 11-point
            ' size.
            RichTextBoxTip.Font = New Font(RichTextBoxTip.Font.Name, 11)

            Dim BoldFont As New Font(RichTextBoxTip.Font, FontStyle.Bold)
            Dim ItalicsFont As New Font(RichTextBoxTip.Font, FontStyle.Italic)

            ' Build a CSS for the string substitution parameters
            Dim Operators As List(Of String) = New List(Of String) From {ConditionsGrid.OperatorAsText("="), ConditionsGrid.OperatorAsText("<>"), ConditionsGrid.OperatorAsText("%x%")}
            Dim ListOfOperators As String = String.Join(", ", Operators.ToArray)
            Dim ListOfValueKeywords As String = String.Join(", ", New List(Of String) From {DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagNone), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagBarcode), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagBlank), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagDatabase), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagDuplicate), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagError), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagIcr), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagImage), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagMult), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagOcr), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagDataValidation)}.ToArray)
            ' List positions fill placeholders {0} to {8} in order, so {0} is a CRLF line break
            ' and {8} is today's short date.
            Dim ItemsToSubstitute As List(Of String) = New List(Of String) From {vbCrLf, vbCr, DataTransform.ValueKeyword(DataTransform.ValueKeywordType.Date), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.Time), ListOfValueKeywords, ListOfOperators, DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagBlank), DataTransform.ValueKeyword(DataTransform.ValueKeywordType.FlagMult), DateTime.Now.ToShortDateString()}

            ' Get the tips text from the resource file and substitute the criteria values:
            Dim sMarkdown As String = String.Format(My.Resources.CriteriaValueTip, ItemsToSubstitute.ToArray)

            RichTextBoxTip.SelectionIndent = 8
            Dim bEscaped As Boolean
            Dim bBold As Boolean
            Dim bItalics As Boolean
            ' For example, "*Go*" gives a bold "Go", and "\*" gives a literal asterisk. Markup
            ' characters themselves are never inserted.
            For Each Character As Char In sMarkdown
                If Not (bEscaped) Then
                    Select Case Character
                        Case "\"
                            bEscaped = True
                            Continue For
                        Case "*"
                            bBold = Not (bBold)
                            ' SelectionFont applies to the text inserted next, so the font change
                            ' takes effect from the following character.
                            RichTextBoxTip.SelectionFont = If(bBold, BoldFont, RichTextBoxTip.Font)
                            Continue For
                        Case "_"
                            bItalics = Not (bItalics)
                            RichTextBoxTip.SelectionFont = If(bItalics, ItalicsFont, RichTextBoxTip.Font)
                            Continue For
                        Case Else
                            'Keep going
                    End Select
                End If
                ' An escape covers only one character, so the flag is cleared after each inserted
                ' character.
                bEscaped = False
                RichTextBoxTip.SelectedText = Character
            Next
            RichTextBoxTip.SelectionStart = 0
            RichTextBoxTip.ScrollToCaret()
        Catch eX As Exception
            ' Falls back to the unrendered resource text, with the markup characters still in it.
            RichTextBoxTip.Text = My.Resources.CriteriaValueTip
            ShowException(New FormatException(My.Resources.CriteriaValueTipError), Me)
        Finally
            RichTextBoxTip.ResumeLayout()
        End Try
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        ' Hiding keeps the form instance and its rendered text for the next time it is shown.
        Me.Hide()
    End Sub

    Private Sub CriteriaTips_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Resets the scroll position while the form is hidden so the tips open at the top next
        ' time.
        If Not (Me.Visible) Then
            RichTextBoxTip.SelectionStart = 0
            RichTextBoxTip.ScrollToCaret()
        End If
    End Sub
End Class
