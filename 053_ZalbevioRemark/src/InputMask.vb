''' <summary>
''' Mask characters are matched case-insensitively. A "/" makes the next character static, and every
''' other character is copied literally.
''' </summary>
Public NotInheritable Class InputMask

#Region " Public Constants "

    Public Const MaskCharacterEscape As String = "/"

#Region " Mask Pattern Characters "

    ' Static characters are any characters that do not have a special meaning in a mask. Static
    ' characters other than MaskCharacterEscape (which is used to escape the next subsequent
    ' character) are always displayed literally when rendering the control.

    Public Const MaskCharacterAnyAscii As String = "X"
    Public Const MaskCharacterNumeric As String = "9"
    Public Const MaskCharacterAlpha As String = "A"
    Public Const MaskCharacterAlphanumeric As String = "N"
    Public Const MaskCharacterAlphaUppercase As String = "U"
    Public Const MaskCharacterAlphaLowercase As String = "L"
    Public Const MaskCharacterHex As String = "H"

#End Region

    ''' <summary>
    ''' Any of these characters marks a pattern as legacy for ContainsLegacyPlaceholders and
    ''' ConvertLegacyPattern.
    ''' </summary>
    Private Shared _LegacyPlaceholders() As Char = New Char() {Chr(11), Chr(215)}

#End Region

#Region " Private Properties "

    Private Shared ReadOnly Property LegacyPlaceholders() As Char()
        Get
            Return _LegacyPlaceholders
        End Get
    End Property

#End Region

#Region " Legacy Support "

    Public Shared Function ContainsLegacyPlaceholders(ByVal pattern As String) As Boolean

        If String.IsNullOrEmpty(pattern) Then Return False

        Return (pattern.IndexOfAny(LegacyPlaceholders) >= 0)

    End Function

    ''' <summary>
    ''' Returns the pattern unchanged unless it holds a legacy placeholder. For example, "A"
    ''' followed by a placeholder becomes "/AX".
    ''' </summary>
    Public Shared Function ConvertLegacyPattern(ByVal pattern As String) As String

        ' Support for old patterns if escaped with /, / doesn't need to be escaped
        ' X is the default placeholder if no placeholder is specified
        ' When upgrading!!! unescaped characters educated guess on conversion

        ' This method assumes that the pattern is NOT currently escaped, thus
        ' will escape any mask characters provided.

        If String.IsNullOrEmpty(pattern) OrElse Not ContainsLegacyPlaceholders(pattern) Then
            Return pattern
        End If

        ' Escape possible new mask characters to ensure casting to new character values works...

        pattern = EscapeLegacyPattern(pattern, MaskCharacterEscape)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterAnyAscii)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterNumeric)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterAlpha)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterAlphanumeric)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterAlphaUppercase)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterAlphaLowercase)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterHex)

        ' All legacy "placeholder" characters are converted to the any-character mask character.

        For Each c As Char In LegacyPlaceholders
            pattern = pattern.Replace(c, MaskCharacterAnyAscii)
        Next

        Return pattern

    End Function

    Public Shared Function EscapeLegacyPattern(ByVal pattern As String, ByVal maskCharacter As String) As String

        If String.IsNullOrEmpty(pattern) OrElse String.IsNullOrEmpty(maskCharacter) Then Return pattern

        ' A non-letter is escaped as is. A letter is escaped in both cases, because
        ' IsMaskCharacter treats "a" and "A" alike. For example, "a9A" with "A" becomes "/a9/A".
        If Not Char.IsLetter(maskCharacter) Then Return pattern.Replace(maskCharacter, MaskCharacterEscape & maskCharacter)

        Dim maskCharacterUpper As String = maskCharacter.ToUpperInvariant
        Dim maskCharacterLower As String = maskCharacter.ToLowerInvariant

        pattern = pattern.Replace(maskCharacterUpper, MaskCharacterEscape & maskCharacterUpper)
        If (maskCharacterUpper = maskCharacterLower) Then Return pattern

        pattern = pattern.Replace(maskCharacterLower, MaskCharacterEscape & maskCharacterLower)

        Return pattern

    End Function

    ''' <summary>
    ''' Legacy "?" becomes any-character and "#" becomes numeric, while lower-case a and x become
    ''' static. Upper-case A and X are not escaped here, so they stay mask characters. For example,
    ''' "##-?a" becomes "99-X/a".
    ''' </summary>
    Public Shared Function ConvertLegacyOcrFormat(ByVal pattern As String) As String

        ' Support for old patterns if escaped with /, / doesn't need to be escaped
        ' X is the default mask character
        ' When upgrading!!!  the unescaped characters educated guess on conversion
        ' Possible free type conversions from old pattern to new
        ' "a" = "/a"
        ' "x" = "/x"
        ' "?" = "X"
        ' "#" = "9"
        ' Everything else that isn't an input pattern should be escaped with /

        If String.IsNullOrEmpty(pattern) Then Return pattern

        ' First, ensure that when we de-escape mask characters that we won't alter a static character from
        ' before (which would alter the behavior of the mask).  Example:
        ' Legacy: "//a" (a = static 'a' character)
        ' This ensures that each mask character is properly escaped to preserve the proper behavior.

        pattern = EscapeLegacyPattern(pattern, MaskCharacterEscape)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterNumeric)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterAlphanumeric)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterAlphaUppercase)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterAlphaLowercase)
        pattern = EscapeLegacyPattern(pattern, MaskCharacterHex)

        ' Second, re-escape all newly-ambiguous mask characters
        pattern = pattern.Replace("a", MaskCharacterEscape & "a")
        pattern = pattern.Replace("x", MaskCharacterEscape & "x")

        ' Third, unescape newly-unambiguous mask characters
        pattern = pattern.Replace("?", MaskCharacterAnyAscii)
        pattern = pattern.Replace("#", MaskCharacterNumeric)

        Return pattern

    End Function

#End Region

#Region " Formatting "

    Public Shared Function ApplyInputMaskFormat(ByVal inputMask As String, ByVal value As String, ByVal strict As Boolean) As String
        Return ApplyInputMaskFormat(inputMask, value, strict, True)
    End Function

    ''' <summary>
    ''' Each unescaped mask character consumes one input character, and static text is copied. For
    ''' example, mask "(999) 999" with "12345" gives "(123) 45" and isCompatible False. isCompatible
    ''' is only ever set to False after its initial True.
    ''' </summary>
    Public Shared Function ApplyInputMaskFormat(ByVal inputMask As String, ByVal value As String, ByVal strict As Boolean, ByRef isCompatible As Boolean) As String

        isCompatible = True
        If String.IsNullOrEmpty(value) OrElse String.IsNullOrEmpty(inputMask) Then Return value

        Dim returnString As New System.Text.StringBuilder
        Dim isEscaped As Boolean = False
        Dim valueLength As Integer = value.Length
        Dim valueIndex As Integer = 0
        Dim valueRemaining As Integer = value.Length
        ' valueIndex and valueRemaining are captured and advanced together, so valueRemaining
        ' always equals the unread input length.
        Dim getNextInputCharacter = Function() As String
                                        Dim nextCharacter As String = value.Substring(valueIndex, 1)
                                        valueIndex += 1
                                        valueRemaining -= 1
                                        Return nextCharacter
                                    End Function

        For maskIndex = 0 To inputMask.Length - 1
            Dim currentChar As String = inputMask.Substring(maskIndex, 1)
            Select Case True
                Case (isEscaped = True)
                    ' This character has been escaped and should be treated as static content, so simply append.
                    returnString.Append(currentChar)
                    isEscaped = False

                Case currentChar = MaskCharacterEscape
                    ' The next character should be treated as a static, so do not add this character.
                    isEscaped = True

                Case IsMaskCharacter(currentChar)
                    If (valueRemaining = 0) Then
                        isCompatible = False
                        returnString.Append(String.Empty)
                    Else
                        Dim appendChar As String = getNextInputCharacter()
                        appendChar = FormatInputCharacter(appendChar, currentChar, strict, isCompatible)
                        returnString.Append(appendChar)
                    End If

                Case Else
                    ' Non-mask character (Static), simply append.
                    returnString.Append(currentChar)

            End Select
        Next
        ' Input left over after the mask makes the result incompatible. In non-strict mode the
        ' remainder is appended; in strict mode it is dropped.
        If (valueRemaining > 0) Then
            isCompatible = False
            If Not (strict) Then
                Do While (valueRemaining <> 0)
                    returnString.Append(getNextInputCharacter())
                Loop
            End If
        End If

        Return returnString.ToString

    End Function

    Private Shared Function FormatInputCharacter(ByVal inputCharacter As String, ByVal maskCharacter As String, ByVal strict As Boolean, ByRef isCompatible As Boolean) As String

        If (IsCharacterValidMatch(inputCharacter, maskCharacter) = True) Then Return inputCharacter

        isCompatible = False
        ' In strict mode a character that does not fit is dropped. Otherwise it is kept, but the
        ' result is still marked incompatible.
        Return If(strict, String.Empty, inputCharacter)

    End Function

    ''' <summary>
    ''' Each entry is the static text before a mask character plus that character, with escape
    ''' slashes removed. For example, "(99)-A" gives "(9", "9", ")-A". Static text after the last
    ''' mask character is not returned.
    ''' </summary>
    Public Shared Function SplitInputMask(ByVal inputMask As String) As List(Of String)

        If String.IsNullOrWhiteSpace(inputMask) Then Return New List(Of String)

        Dim returnArray As New List(Of String)
        Dim isEscaped As Boolean = False

        Dim currentMaskEntry As New System.Text.StringBuilder
        For maskIndex = 0 To inputMask.Length - 1

            Dim currentMaskChar As String = inputMask.Substring(maskIndex, 1)
            Select Case True
                Case (isEscaped = True)
                    ' This character has been escaped and should be treated as static content, so simply append.
                    currentMaskEntry.Append(currentMaskChar)
                    isEscaped = False

                Case (currentMaskChar = MaskCharacterEscape)
                    ' The next character should be treated as a static, so do not add this character.
                    isEscaped = True

                Case IsMaskCharacter(currentMaskChar)
                    currentMaskEntry.Append(currentMaskChar)
                    returnArray.Add(currentMaskEntry.ToString)
                    currentMaskEntry.Clear()

                Case Else
                    currentMaskEntry.Append(currentMaskChar)

            End Select

        Next

        Return returnArray

    End Function

#End Region

#Region " Validation "

    Private Shared Function IsCharacterValidMatch(ByVal character As String, ByVal maskCharacter As String) As Boolean

        ' A blank mask character accepts anything. Only the first character of the input is
        ' tested.
        If String.IsNullOrWhiteSpace(maskCharacter) Then Return True
        If String.IsNullOrEmpty(character) Then Return False

        character = CStr(character.First)
        Dim validationEx As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(".")

        ' Upper-casing lets "u" and "l" apply the upper-case and lower-case rules. Numeric also
        ' accepts ".".
        Select Case maskCharacter.ToUpperInvariant
            Case MaskCharacterAnyAscii
                ' All input characters, Printing or Non-Printing, are allowed
                Return True

            Case MaskCharacterNumeric
                validationEx = New System.Text.RegularExpressions.Regex("\d|\.")

            Case MaskCharacterAlpha
                ' Alpha character validation (When casing is disabled)
                validationEx = New System.Text.RegularExpressions.Regex("[a-zA-Z]")

            Case MaskCharacterAlphaUppercase
                ' Alpha character validation (Upper casing)
                validationEx = New System.Text.RegularExpressions.Regex("[A-Z]")

            Case MaskCharacterAlphaLowercase
                ' Alpha character validation (Lower casing)
                validationEx = New System.Text.RegularExpressions.Regex("[a-z]")

            Case MaskCharacterAlphanumeric
                ' Alpha-Numeric character validation (When casing is disabled)
                validationEx = New System.Text.RegularExpressions.Regex("[a-zA-Z\d\.]")

            Case MaskCharacterHex
                ' Hexidecimal character validation
                validationEx = New System.Text.RegularExpressions.Regex("[a-fA-F\d]")

        End Select

        Return validationEx.Match(character).Success

    End Function

    Public Shared Function IsMaskCharacter(ByVal currentChar As String) As Boolean

        ' Whitespace is never a mask character.
        If (String.IsNullOrWhiteSpace(currentChar) = True) Then Return False

        Select Case currentChar.ToUpperInvariant
            Case MaskCharacterAnyAscii,
                MaskCharacterNumeric,
                MaskCharacterAlpha,
                MaskCharacterAlphanumeric,
                MaskCharacterAlphaUppercase,
                MaskCharacterAlphaLowercase,
                MaskCharacterHex
                Return True

        End Select

        Return False

    End Function

    ''' <summary>
    ''' Counts unescaped mask characters, e.g. "99/9A" counts 3. A requiredItemCount of 0 accepts
    ''' any count, and an empty mask gives True with a count of 0.
    ''' </summary>
    Public Shared Function IsInputMaskCompatible(ByVal inputMask As String, ByVal requiredItemCount As Integer, ByRef maskCharCount As Integer) As Boolean

        maskCharCount = 0
        If String.IsNullOrEmpty(inputMask) Then Return True

        For index = 0 To inputMask.Length - 1

            If Not IsMaskCharacter(inputMask.Substring(index, 1)) Then Continue For
            If IsCharacterEscaped(inputMask, index) Then Continue For

            maskCharCount += 1

        Next

        Return (requiredItemCount = 0 OrElse maskCharCount = requiredItemCount)

    End Function

    ''' <summary>
    ''' A character is escaped when an odd number of "/" characters directly precede it. For
    ''' example, in "/9" the 9 is escaped, but in "//9" it is not.
    ''' </summary>
    Public Shared Function IsCharacterEscaped(ByVal inputMask As String, ByVal cursor As Integer) As Boolean

        If (cursor > 0) AndAlso (String.IsNullOrWhiteSpace(inputMask) = False) AndAlso
            (inputMask.Substring(cursor - 1, 1) = MaskCharacterEscape) Then

            Dim runCount As Integer
            Static recursive As Boolean

            ' While counting, the static flag makes nested calls report only whether the previous
            ' character is "/", so the loop measures the run length.
            If (recursive = True) Then Return True

            Try
                runCount += 1
                recursive = True

                cursor -= 1
                While cursor > 0
                    If Not IsCharacterEscaped(inputMask, cursor) Then Exit While

                    runCount += 1
                    cursor -= 1
                End While

                recursive = False

            Catch
                recursive = False
                Throw

            End Try

            ' Mod 2 gives 1 for an odd run, which converts to True, and 0 for an even run, which
            ' converts to False.
            Return runCount Mod 2

        End If

        Return False

    End Function

#End Region

End Class
