Imports Scripting

Partial Public Class Excel36

    ''' <summary>The characters the number formats are built from.</summary>
    Private Const HDot As Char = "."c
    Private Const HZero As Char = "0"c
    Private Const HPercent As Char = "%"c

    ''' <summary>
    ''' Takes the report settings the caller put in the preferences under the PreferenceUser*
    ''' keys; a setting left out keeps its initial value. The partially correct category is 0
    ''' when a partially correct answer counts as incorrect.
    ''' </summary>
    Private Sub ReadPreferencesAndSettings(Preferences As Dictionary)
        Dim keys = Preferences.Keys()
        If keys.Contains(PreferenceUserDecimalPlacesExcel) Then iDecimalPlaces = CInt(Preferences(PreferenceUserDecimalPlacesExcel))
        If keys.Contains(PreferenceUserPartitionFactor) Then iPartitionFactor = CInt(Preferences(PreferenceUserPartitionFactor))
        If keys.Contains(PreferenceUserIDDelimiter) Then sIDDelimiter = CStr(Preferences(PreferenceUserIDDelimiter))
        If keys.Contains(PreferenceUserPartiallyCorrectCategory) Then bTreatPartialCreditAsIncorrect = CInt(Preferences(PreferenceUserPartiallyCorrectCategory)) = 0
    End Sub

End Class

Partial Module basError

    ''' <summary>The line number an exception's text gives for its first frame (":line N"), 0 when it gives none.</summary>
    Friend Function GetLineNumber(ByVal sException As String) As Integer
        Dim oMatch = Text.RegularExpressions.Regex.Match(sException, ":line (\d+)")
        Return If(oMatch.Success, CInt(oMatch.Groups(1).Value), 0)
    End Function

End Module
