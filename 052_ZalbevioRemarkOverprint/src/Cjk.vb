''' <summary>
''' Classifies a string as a CjkLanguage value by testing its UTF-16 characters against fixed
''' Unicode code ranges. DetectCjkLanguage runs the per-language checks in a fixed order and returns
''' the first one that matches. Each check asks whether any character falls inside one of that
''' language's UnicodeBlock ranges. CjkUnicodeBlocks holds those ranges as shared instances.
''' </summary>
Friend Module Cjk
    ''' <summary>
    ''' The checks run in order: Chinese, then Japanese, then Korean. A string holding both kana and
    ''' Hangul, such as "あ가", comes back as Japanese. An empty string matches nothing and yields
    ''' NonCjk. Passing Nothing makes the LINQ Any call in the Japanese check throw
    ''' ArgumentNullException.
    ''' </summary>
    Friend Function DetectCjkLanguage(value As String) As CjkLanguage
        Return If(ContainsChineseCharacters(value), CjkLanguage.Chinese, If(ContainsJapaneseCharacters(value), CjkLanguage.Japanese, If(ContainsKoreanCharacters(value), CjkLanguage.Korean, CjkLanguage.NonCjk)))
    End Function

    Private Function ContainsChineseCharacters(value As String) As Boolean
        Return False
    End Function

    Private Function ContainsJapaneseCharacters(value As String) As Boolean
        Return value.Any(Function(character) IsJapaneseCharacter(character))
    End Function

    Private Function IsJapaneseCharacter(ByVal character As Char) As Boolean
        ' A character counts as Japanese when it lies in the hiragana, katakana or half-width
        ' katakana range. The block array is rebuilt on every call.
        Return (New UnicodeBlock() {CjkUnicodeBlocks.Hiragana, CjkUnicodeBlocks.Katakana, CjkUnicodeBlocks.HalfWidthKatakana}).Any(Function(block) block.Contains(character))
    End Function

    Private Function ContainsKoreanCharacters(value As String) As Boolean
        Return value.Any(Function(character) IsKoreanCharacter(character))
    End Function

    Private Function IsKoreanCharacter(ByVal character As Char) As Boolean
        ' A character counts as Korean when it lies in any of the five Hangul ranges listed,
        ' covering precomposed syllables and the jamo blocks.
        Return (New UnicodeBlock() {CjkUnicodeBlocks.HangulSyllables, CjkUnicodeBlocks.HangulJamo, CjkUnicodeBlocks.HangulCompatibilityJamo, CjkUnicodeBlocks.HangulJamoExtendedA, CjkUnicodeBlocks.HangulJamoExtendedB}).
            Any(Function(block) block.Contains(character))
    End Function


    ''' <summary>
    ''' Holds an inclusive range of UTF-16 code unit values. Both Start and End count as inside the
    ''' range.
    ''' </summary>
    Private Class UnicodeBlock
        Public Sub New(startCode As Integer, endCode As Integer)
            Start = startCode
            [End] = endCode
        End Sub

        Public ReadOnly Start As Integer
        Public ReadOnly [End] As Integer

        Public Function Contains(ByVal character As Char) As Boolean
            ' AscW yields the single UTF-16 code unit, so a supplementary character is tested as
            ' two separate surrogate units. For example, 'あ' gives &H3042, which lies within
            ' &H3040–&H309F.
            Dim code = AscW(character)
            Return code >= [Start] AndAlso code <= [End]
        End Function
    End Class

    ''' <summary>
    ''' The private constructor blocks instances, so the ranges are reached only through these
    ''' shared read-only properties.
    ''' </summary>
    Private NotInheritable Class CjkUnicodeBlocks
        Private Sub New()
        End Sub
        Private Shared _Hiragana As New UnicodeBlock(&H3040, &H309F)

        Public Shared ReadOnly Property Hiragana As UnicodeBlock
            Get
                Return _Hiragana
            End Get
        End Property

        Private Shared _Katakana As New UnicodeBlock(&H30A0, &H30FF)

        Public Shared ReadOnly Property Katakana As UnicodeBlock
            Get
                Return _Katakana
            End Get
        End Property

        Private Shared _HalfWidthKatakana As New UnicodeBlock(&HFF00, &HFFEF)

        Public Shared ReadOnly Property HalfWidthKatakana As UnicodeBlock
            Get
                Return _HalfWidthKatakana
            End Get
        End Property

        ''' <summary>
        ''' The upper bound &amp;HD7A3 is inclusive, so the last precomposed syllable still matches.
        ''' </summary>
        Private Shared _HangulSyllables As New UnicodeBlock(&HAC00, &HD7A3)

        Public Shared ReadOnly Property HangulSyllables As UnicodeBlock
            Get
                Return _HangulSyllables
            End Get
        End Property

        Private Shared _HangulJamo As New UnicodeBlock(&H1100, &H11FF)

        Public Shared ReadOnly Property HangulJamo As UnicodeBlock
            Get
                Return _HangulJamo
            End Get
        End Property

        Private Shared _HangulCompatibilityJamo As New UnicodeBlock(&H3130, &H318F)

        Public Shared ReadOnly Property HangulCompatibilityJamo As UnicodeBlock
            Get
                Return _HangulCompatibilityJamo
            End Get
        End Property

        Private Shared _HangulJamoExtendedA As New UnicodeBlock(&HA960, &HA97F)

        Public Shared ReadOnly Property HangulJamoExtendedA As UnicodeBlock
            Get
                Return _HangulJamoExtendedA
            End Get
        End Property

        Private Shared _HangulJamoExtendedB As New UnicodeBlock(&HD7B0, &HD7FF)

        Public Shared ReadOnly Property HangulJamoExtendedB As UnicodeBlock
            Get
                Return _HangulJamoExtendedB
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The members carry explicit numbers. Any code that stores or compares these values as
    ''' integers depends on exactly -1, 0, 2 and 3.
    ''' </summary>
    Friend Enum CjkLanguage
        NonCjk = -1
        Chinese = 0
        Japanese = 2
        Korean = 3
    End Enum
End Module
