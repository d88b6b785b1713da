''' <summary>
''' Holds spell-checking options: a language choice, main and custom dictionary paths, and flags for
''' which words to check or skip. Unlike the FTP and SMTP settings classes it keeps no dirty flag,
''' so the setters simply store values with no checking or change tracking.
''' </summary>
<Microsoft.VisualBasic.ComClass(SpellSettings.ClassId, SpellSettings.InterfaceId, SpellSettings.EventsId)> Public Class SpellSettings

#Region " COM GUIDs "

    Public Const ClassId As String = "5ce7e760-6ee6-443a-8bd0-a4b3772869a9"
    Public Const InterfaceId As String = "1e922990-7deb-4f10-ae4b-1b0da9e78faa"
    Public Const EventsId As String = "7953f4b1-db06-467b-bd3a-97f6135f0695"

#End Region

    'Values for the settings.
    Public Enum LanguageType As Integer
        ''' <summary>
        ''' Members carry explicit values 0 to 6, so a language saved or passed as an integer maps
        ''' back to the same member; renumbering them would change what existing integers mean.
        ''' </summary>
        ENGLISH = 0
        DUTCH = 1
        FRENCH = 2
        GERMAN = 3
        ITALIAN = 4
        PORTUGUESE = 5
        SPANISH = 6
    End Enum

    'Instances of the settings.
    Private _LanguageParser As LanguageType = LanguageType.ENGLISH
    ''' <summary>
    ''' The two dictionary fields start as Nothing, not as empty strings, until a value is assigned.
    ''' </summary>
    Private _MainDictionary As String
    Private _CustomDictionary As String
    Private _CheckCompoundWords As Boolean
    ''' <summary>
    ''' Hyphenated-word checking and the three ignore options default to True, while compound-word
    ''' checking and excluding custom words from suggestions default to False.
    ''' </summary>
    Private _CheckHyphenatedWords As Boolean = True
    Private _IgnoreURLsAndEmailAddresses As Boolean = True
    Private _IgnoreWordsInUppercase As Boolean = True
    Private _IgnoreWordsWithDigits As Boolean = True
    Private _ExcludeCustomInSuggestions As Boolean

    'Properties to access settings.
    Public Property LanguageParser() As LanguageType
        Get
            Return _LanguageParser
        End Get
        Set(ByVal value As LanguageType)
            ' Any LanguageType value is accepted, including an integer cast such as 9 that names
            ' no member.
            Me._LanguageParser = value
        End Set
    End Property

    Public Property MainDictionary() As String
        Get
            Return _MainDictionary
        End Get
        Set(ByVal value As String)
            Me._MainDictionary = value
        End Set
    End Property

    Public Property CustomDictionary() As String
        Get
            Return _CustomDictionary
        End Get
        Set(ByVal value As String)
            Me._CustomDictionary = value
        End Set
    End Property

    Public Property CheckCompoundWords() As Boolean
        Get
            Return _CheckCompoundWords
        End Get
        Set(ByVal value As Boolean)
            Me._CheckCompoundWords = value
        End Set
    End Property

    Public Property CheckHyphenatedWords() As Boolean
        Get
            Return _CheckHyphenatedWords
        End Get
        Set(ByVal value As Boolean)
            Me._CheckHyphenatedWords = value
        End Set
    End Property

    Public Property IgnoreURLsAndEmailAddresses() As Boolean
        Get
            Return _IgnoreURLsAndEmailAddresses
        End Get
        Set(ByVal value As Boolean)
            Me._IgnoreURLsAndEmailAddresses = value
        End Set
    End Property

    Public Property IgnoreWordsInUppercase() As Boolean
        Get
            Return _IgnoreWordsInUppercase
        End Get
        Set(ByVal value As Boolean)
            Me._IgnoreWordsInUppercase = value
        End Set
    End Property

    Public Property IgnoreWordsWithDigits() As Boolean
        Get
            Return _IgnoreWordsWithDigits
        End Get
        Set(ByVal value As Boolean)
            Me._IgnoreWordsWithDigits = value
        End Set
    End Property

    Public Property ExcludeCustomInSuggestions() As Boolean
        Get
            Return _ExcludeCustomInSuggestions
        End Get
        Set(ByVal value As Boolean)
            Me._ExcludeCustomInSuggestions = value
        End Set
    End Property

End Class
