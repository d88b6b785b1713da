' Stands in for the models of the ABBYY Cloud OCR SDK v2 client (Abbyy.CloudSdk.V2.Client, not
' served): AuthInfo, TaskInfo, TextFieldProcessingParams and the enums that AbbyyEngine and
' AbbyyOptions use; the enums keep the numbers that AbbyyEngine's own enums are cast from.
Namespace Models
    Public Class AuthInfo
        Public Property ApplicationId As String
        Public Property Password As String
        Public Property Host As String
    End Class

    Public Class TaskInfo
        Public Property TaskId As Guid
        Public Property Status As Enums.TaskStatus
        ''' <summary>Milliseconds to wait before asking for the status again.</summary>
        Public Property RequestStatusDelay As Integer
        Public Property ResultUrls As New List(Of String)
        Public Property [Error] As String
    End Class
End Namespace

Namespace Models.RequestParams
    Public Class TextFieldProcessingParams
        Public Property Language As String
        Public Property TextTypes As Enums.TextType()
        Public Property MarkingType As Enums.MarkingType?
        Public Property WritingStyle As Enums.WritingStyle?
        Public Property LetterSet As String
        Public Property OneTextLine As Boolean?
        Public Property OneWordPerTextLine As Boolean?
        Public Property PlaceholdersCount As Integer?
        Public Property RegExp As String
    End Class
End Namespace

Namespace Models.Enums
    Public Enum TaskStatus
        Submitted
        Queued
        InProgress
        Completed
        ProcessingFailed
    End Enum

    Public Enum TextType
        Normal = 1
        Typewriter = 2
        Matrix = 3
        Index = 4
        Handprinted = 5
        OcrA = 6
        OcrB = 7
        E13b = 8
        Cmc7 = 9
        Gothic = 10
    End Enum

    Public Enum MarkingType
        SimpleText = 1
        UnderlinedText = 2
        TextInFrame = 3
        GreyBoxes = 4
        CharBoxSeries = 5
        SimpleComb = 6
        CombInFrame = 7
        PartitionedFrame = 8
    End Enum

    Public Enum WritingStyle
        [Default] = 0
        American = 1
        German = 2
        Russian = 3
        Polish = 4
        Thai = 5
        Japanese = 6
        Arabic = 7
        Baltic = 8
        British = 9
        Bulgarian = 10
        Canadian = 11
        Czech = 12
        Croatian = 13
        French = 14
        Greek = 15
        Hungarian = 16
        Italian = 17
        Romanian = 18
        Slovak = 19
        Spanish = 20
        Turkish = 21
        Ukrainian = 22
        Common = 23
        Chinese = 24
        Azerbaijan = 25
        Kazakh = 26
        Kirgiz = 27
        Latvian = 28
    End Enum
End Namespace
