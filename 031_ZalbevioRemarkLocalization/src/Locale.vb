' Wraps .NET culture data in a small Locale record, so the rest of the program sees only an ID,
' name, display name and three-letter language code. Locales builds a new Locale from a
' CultureInfo on every call and keeps no state between calls. Lookups go by culture name or LCID,
' and the full list holds the neutral cultures that .NET knows.
Imports System.Globalization

Public Class Locale

    Public Property ID As Integer
    Public Property Name As String
    Public Property DisplayName As String
    Public Property ThreeLetterISOLanguageName As String

End Class

Public Class Locales

    ''' <summary>
    ''' Unknown or malformed names make the CultureInfo constructor in Item throw, and the catch
    ''' turns any exception into False, so this overload does not throw.
    ''' </summary>
    Public Function Exists(localeName As String) As Boolean

        Try

            Return Item(localeName) IsNot Nothing

        Catch
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same as the name overload: an LCID that .NET does not recognise makes Item throw, which is
    ''' reported as False.
    ''' </summary>
    Public Function Exists(localeId As Integer) As Boolean

        Try

            Return Item(localeId) IsNot Nothing

        Catch
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Throws CultureNotFoundException for an unknown name. Exists is the variant that does not
    ''' throw.
    ''' </summary>
    Public Function Item(localeName As String) As Locale

        Dim culture As New CultureInfo(localeName)

        Return New Locale With {
                    .DisplayName = culture.DisplayName,
                    .ID = culture.LCID,
                    .Name = culture.Name,
                    .ThreeLetterISOLanguageName = culture.ThreeLetterISOLanguageName
                }

    End Function

    Public Function Item(localeId As Integer) As Locale

        Dim culture As New CultureInfo(localeId)

        Return New Locale With {
                    .DisplayName = culture.DisplayName,
                    .ID = culture.LCID,
                    .Name = culture.Name,
                    .ThreeLetterISOLanguageName = culture.ThreeLetterISOLanguageName
                }

    End Function

    ''' <summary>
    ''' Only neutral cultures are included, so a language such as "fr" appears but a region-specific
    ''' culture such as "fr-FR" does not.
    ''' </summary>
    Public Function List() As List(Of Locale)

        Dim result As New List(Of Locale)

        For Each culture In CultureInfo.GetCultures(CultureTypes.NeutralCultures)

            result.Add(New Locale With {
                .DisplayName = culture.DisplayName,
                .ID = culture.LCID,
                .Name = culture.Name,
                .ThreeLetterISOLanguageName = culture.ThreeLetterISOLanguageName
            })

        Next

        Return result

    End Function

    Public Function Count() As Integer

        ' Builds the whole culture list again on each call, and Any and HasMultiple repeat that
        ' work.
        Return List.Count

    End Function

    Public Function Any() As Integer

        Return Count() > 0

    End Function

    Public Function HasMultiple() As Integer

        Return Count() > 1

    End Function

End Class
