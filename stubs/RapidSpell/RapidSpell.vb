' Stand-in for Keyoti RapidSpell (RapidSpellDialog, its checker engine and ComClientInteropSupport),
' a commercial spell checker that is not served. The checking is done by WeCantSpell.Hunspell with a
' Hunspell dictionary: DictFilePath names its .dic file (the .aff file lies beside it), and
' UserDictionaryFile is a plain word list, one word a line, that Add writes to. Key accepts any text
' and checks nothing.
Imports System.IO
Imports System.Text.RegularExpressions
Imports WeCantSpell.Hunspell

Namespace Keyoti.RapidSpell

    Public Enum LanguageType
        English
        French
        German
        Spanish
        Italian
        Dutch
        Portuguese
    End Enum

    Public Enum OperationScope
        BestGuess
        All
    End Enum

    Public Enum SuggestionsMethodType
        HashingSuggestions
        PhoneticSuggestions
    End Enum

    ''' <summary>Started once by COM clients; any key is accepted.</summary>
    Public Class ComClientInteropSupport
        Public Property Key As String = ""
    End Class

    ''' <summary>The words the checker finds wrong, with the rules it is given.</summary>
    Public Class CheckerEngine
        Private m_Dictionary As WordList
        Private m_DictionaryFile As String
        Private ReadOnly m_UserWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private m_UserFile As String
        Private m_IgnoreCapitalized As Boolean
        Private m_IncludeUserInSuggestions As Boolean = True

        Public Property LanguageParser As LanguageType = LanguageType.English
        Public Property CheckCompoundWords As Boolean
        Public Property LookIntoHyphenatedText As Boolean = True
        Public Property IgnoreURLsAndEmailAddresses As Boolean = True
        Public Property IgnoreWordsWithDigits As Boolean = True

        Public Property DictFilePath As String
            Get
                Return m_DictionaryFile
            End Get
            Set(ByVal value As String)
                If value = m_DictionaryFile Then Return
                m_DictionaryFile = value
                m_Dictionary = Nothing
            End Set
        End Property

        ''' <summary>Reads the user's word list; the file is made when the first word is added.</summary>
        Public Sub SetUserDictionary(ByVal file As String)
            m_UserFile = file
            m_UserWords.Clear()
            If Not String.IsNullOrEmpty(file) AndAlso IO.File.Exists(file) Then
                For Each word As String In IO.File.ReadAllLines(file)
                    If word.Trim().Length > 0 Then m_UserWords.Add(word.Trim())
                Next
            End If
        End Sub

        Public Sub SetIgnoreCapitalizedWords(ByVal ignore As Boolean)
            m_IgnoreCapitalized = ignore
        End Sub

        Public Sub SetIncludeUserDictionaryInSuggestions(ByVal include As Boolean)
            m_IncludeUserInSuggestions = include
        End Sub

        Friend Sub AddWord(ByVal word As String)
            If Not m_UserWords.Add(word) OrElse String.IsNullOrEmpty(m_UserFile) Then Return
            IO.File.AppendAllText(m_UserFile, word & Environment.NewLine)
        End Sub

        Private Function Dictionary() As WordList
            If m_Dictionary Is Nothing Then m_Dictionary = WordList.CreateFromFiles(m_DictionaryFile)
            Return m_Dictionary
        End Function

        ''' <summary>The words of the text, with their places, that are wrong under the rules.</summary>
        Friend Function FindErrors(ByVal text As String) As List(Of Match)
            Dim found As New List(Of Match)
            Dim skip As New List(Of Match)
            If IgnoreURLsAndEmailAddresses Then skip.AddRange(Regex.Matches(text, "(\w+://\S+|www\.\S+|[\w.+-]+@[\w-]+\.[\w.]+)").Cast(Of Match)())
            Dim pattern As String = If(LookIntoHyphenatedText, "[\p{L}\d']+", "[\p{L}\d'][\p{L}\d'-]*")
            For Each m As Match In Regex.Matches(text, pattern)
                Dim word As String = m.Value.Trim("'"c)
                If word.Length = 0 OrElse skip.Any(Function(s) m.Index >= s.Index AndAlso m.Index < s.Index + s.Length) Then Continue For
                If IgnoreWordsWithDigits AndAlso word.Any(AddressOf Char.IsDigit) Then Continue For
                If m_IgnoreCapitalized AndAlso word = word.ToUpperInvariant() Then Continue For
                If m_UserWords.Contains(word) Then Continue For
                If Not Dictionary().Check(word) Then found.Add(m)
            Next
            Return found
        End Function

        Friend Function Suggest(ByVal word As String) As List(Of String)
            Dim result As List(Of String) = Dictionary().Suggest(word).ToList()
            If m_IncludeUserInSuggestions Then
                result.AddRange(m_UserWords.Where(Function(w) w.StartsWith(word.Substring(0, 1), StringComparison.OrdinalIgnoreCase) AndAlso Not result.Contains(w)))
            End If
            Return result
        End Function
    End Class

    ''' <summary>The captions of the dialog.</summary>
    Public Class RapidSpellTexts
        Public Property AddButtonText As String = "Add"
        Public Property CancelButtonText As String = "Cancel"
        Public Property ChangeAllButtonText As String = "Change All"
        Public Property ChangeButtonText As String = "Change"
        Public Property CheckCompletePopUpText As String = "The spelling check is complete."
        Public Property CheckCompletePopUpTitle As String = "Spelling"
        Public Property CheckingSpellingText As String = "Checking Document..."
        Public Property DialogTitleText As String = "Spelling"
        Public Property FindSuggestionsLabelText As String = "Find Suggestions?"
        Public Property FindingSuggestionsLabelText As String = "Finding Suggestions..."
        Public Property FinishedCheckingSelectionPopUpText As String = "Finished checking selection."
        Public Property FinishedCheckingSelectionPopUpTitle As String = "Spelling"
        Public Property IgnoreAllButtonText As String = "Ignore All"
        Public Property IgnoreButtonText As String = "Ignore"
        Public Property InDictionaryLabelText As String = "In Dictionary:"
        Public Property NoSuggestionsText As String = "No Suggestions."
        Public Property NotInDictionaryLabelText As String = "Not In Dictionary:"
        Public Property RemoveDuplicateWordText As String = "Remove duplicate word"
        Public Property ResumeButtonText As String = "Resume"
        Public Property SuggestionsLabelText As String = "Suggestions:"
    End Class

    ''' <summary>
    ''' Checks the text box it is given: for each wrong word it selects the word and asks the user to
    ''' ignore it (once or always), change it (here or everywhere), add it to the user's word list, or
    ''' stop.
    ''' </summary>
    Public Class RapidSpellDialog
        Inherits System.ComponentModel.Component

        Private ReadOnly m_Engine As New CheckerEngine()

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public ReadOnly Property CheckerEngine As CheckerEngine
            Get
                Return m_Engine
            End Get
        End Property

        Public ReadOnly Property Texts As New RapidSpellTexts()

        Public Property TextBoxBaseToCheck As TextBoxBase
        Public Property ThirdPartyTextComponentToCheck As Object

        Public Property DictFilePath As String
            Get
                Return m_Engine.DictFilePath
            End Get
            Set(ByVal value As String)
                m_Engine.DictFilePath = value
            End Set
        End Property

        Public Property UserDictionaryFile As String
            Get
                Return m_UserFile
            End Get
            Set(ByVal value As String)
                m_UserFile = value
                m_Engine.SetUserDictionary(value)
            End Set
        End Property
        Private m_UserFile As String

        Public Property IgnoreCapitalizedWords As Boolean
            Get
                Return m_IgnoreCapitalized
            End Get
            Set(ByVal value As Boolean)
                m_IgnoreCapitalized = value
                m_Engine.SetIgnoreCapitalizedWords(value)
            End Set
        End Property
        Private m_IgnoreCapitalized As Boolean

        Public Property IncludeUserDictionaryInSuggestions As Boolean
            Get
                Return m_IncludeUser
            End Get
            Set(ByVal value As Boolean)
                m_IncludeUser = value
                m_Engine.SetIncludeUserDictionaryInSuggestions(value)
            End Set
        End Property
        Private m_IncludeUser As Boolean = True

        Public Property IgnoreURLsAndEmailAddresses As Boolean
            Get
                Return m_Engine.IgnoreURLsAndEmailAddresses
            End Get
            Set(ByVal value As Boolean)
                m_Engine.IgnoreURLsAndEmailAddresses = value
            End Set
        End Property

        Public Property IgnoreWordsWithDigits As Boolean
            Get
                Return m_Engine.IgnoreWordsWithDigits
            End Get
            Set(ByVal value As Boolean)
                m_Engine.IgnoreWordsWithDigits = value
            End Set
        End Property

        Public Property LookIntoHyphenatedText As Boolean
            Get
                Return m_Engine.LookIntoHyphenatedText
            End Get
            Set(ByVal value As Boolean)
                m_Engine.LookIntoHyphenatedText = value
            End Set
        End Property

        Public Property CheckCompoundWords As Boolean
            Get
                Return m_Engine.CheckCompoundWords
            End Get
            Set(ByVal value As Boolean)
                m_Engine.CheckCompoundWords = value
            End Set
        End Property

        Public Property LanguageParser As LanguageType
            Get
                Return m_Engine.LanguageParser
            End Get
            Set(ByVal value As LanguageType)
                m_Engine.LanguageParser = value
            End Set
        End Property

        ' Dialog look and options kept as given.
        Public Property AllOperationScope As OperationScope
        Public Property AllowAnyCase As Boolean
        Public Property AllowMixedCase As Boolean
        Public Property AlwaysShowDialog As Boolean
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property ConsiderationRange As Integer = 500
        Public Property ControlBox As Boolean = True
        Public Property FindCapitalizedSuggestions As Boolean
        Public Property FormBorderStyle As FormBorderStyle = FormBorderStyle.Sizable
        Public Property GUILanguage As LanguageType
        Public Property Icon As Icon
        Public Property IgnoreXML As Boolean
        Public Property Location As Point
        Public Property MdiParent As Form
        Public Property MinimizeBox As Boolean = True
        Public Property Modal As Boolean
        Public Property ModalAutoDispose As Boolean = True
        Public Property ModalOwner As IWin32Window
        Public Property QueryTextBoxMultiline As Boolean = True
        Public Property SeparateHyphenWords As Boolean
        Public Property ShowFinishedBoxAtEnd As Boolean = True
        Public Property ShowInTaskbar As Boolean
        Public Property SizeGripStyle As SizeGripStyle
        Public Property StartPosition As FormStartPosition = FormStartPosition.CenterParent
        Public Property SuggestionsMethod As SuggestionsMethodType
        Public Property SuggestSplitWords As Boolean
        Public Property TopLevel As Boolean = True
        Public Property TopMost As Boolean
        Public Property V2Parser As Boolean
        Public Property WarnDuplicates As Boolean

        ''' <summary>Goes through the text box's words from the start.</summary>
        Public Sub Check()
            Dim box As TextBoxBase = TextBoxBaseToCheck
            If box Is Nothing Then Return
            Dim ignored As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim changeAll As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim start As Integer = 0
            Do
                Dim bad As Match = m_Engine.FindErrors(box.Text).FirstOrDefault(Function(m) m.Index >= start AndAlso Not ignored.Contains(m.Value))
                If bad Is Nothing Then Exit Do
                box.Select(bad.Index, bad.Length)
                Dim replacement As String = Nothing
                If changeAll.TryGetValue(bad.Value, replacement) Then
                    box.SelectedText = replacement
                    start = bad.Index + replacement.Length
                    Continue Do
                End If
                Dim choice As String = Ask(bad.Value, replacement)
                Select Case choice
                    Case Texts.IgnoreButtonText
                        start = bad.Index + bad.Length
                    Case Texts.IgnoreAllButtonText
                        ignored.Add(bad.Value)
                    Case Texts.AddButtonText
                        m_Engine.AddWord(bad.Value)
                    Case Texts.ChangeButtonText, Texts.ChangeAllButtonText
                        If choice = Texts.ChangeAllButtonText Then changeAll(bad.Value) = replacement
                        box.SelectedText = replacement
                        start = bad.Index + replacement.Length
                    Case Else
                        Return
                End Select
            Loop
            If ShowFinishedBoxAtEnd Then MessageBox.Show(ModalOwner, Texts.CheckCompletePopUpText, Texts.CheckCompletePopUpTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>Shows the word and its suggestions; returns the caption of the button pressed.</summary>
        Private Function Ask(ByVal word As String, ByRef replacement As String) As String
            Using form As New Form With {.Text = Texts.DialogTitleText, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = StartPosition,
                                         .ClientSize = New Size(380, 210), .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = ShowInTaskbar}
                Dim label As New Label With {.Text = Texts.NotInDictionaryLabelText, .Location = New Point(8, 8), .AutoSize = True}
                Dim query As New TextBox With {.Text = word, .Location = New Point(8, 26), .Width = 250}
                Dim list As New ListBox With {.Location = New Point(8, 56), .Size = New Size(250, 140)}
                Dim suggestions As List(Of String) = m_Engine.Suggest(word)
                If suggestions.Count = 0 Then list.Items.Add(Texts.NoSuggestionsText) Else list.Items.AddRange(suggestions.ToArray())
                AddHandler list.SelectedIndexChanged, Sub(s, e) If suggestions.Count > 0 Then query.Text = CStr(list.SelectedItem)
                If suggestions.Count > 0 Then list.SelectedIndex = 0
                form.Controls.AddRange(New System.Windows.Forms.Control() {label, query, list})
                Dim chosen As String = Texts.CancelButtonText
                Dim top As Integer = 26
                For Each caption As String In {Texts.IgnoreButtonText, Texts.IgnoreAllButtonText, Texts.ChangeButtonText, Texts.ChangeAllButtonText, Texts.AddButtonText, Texts.CancelButtonText}
                    Dim button As New Button With {.Text = caption, .Location = New Point(270, top), .Width = 100}
                    AddHandler button.Click, Sub(s, e)
                                                 chosen = caption
                                                 form.Close()
                                             End Sub
                    form.Controls.Add(button)
                    top += 30
                Next
                form.ShowDialog(ModalOwner)
                replacement = query.Text
                Return chosen
            End Using
        End Function
    End Class

End Namespace
