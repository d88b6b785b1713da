''' <summary>
''' Describes an OCR recognition field. Construction fixes the recognition type to OCR and applies
''' the OCR default threshold. Copy returns a new OCRField carrying the same geometry, pattern,
''' trigger and attributes; its Key is a new GUID unless keepKey is True, and DB and Questions are
''' copied only when present.
''' </summary>
Public Class OCRField
    Inherits Field

    Public Property Type As Template.OCRFieldType = Template.OCRFieldType.None

    Public Sub New()
        MyBase.New()
        Me._RecognitionType = Template.RecognitionType.OCR
        Me.Threshold = ThresholdDefault.OCR
    End Sub


    Public Function Copy(Optional keepKey As Boolean = False) As OCRField
        Dim f As New OCRField
        f.Bottom = Me.Bottom
        f.DataType = Me.DataType
        f._DB = Me.DB?.Copy()
        f.FieldName = Me.FieldName
        f.Key = If(keepKey, Me.Key, System.Guid.NewGuid.ToString)
        f.Left = Me.Left
        f.Orientation = Me.Orientation
        f._Questions = Me.Questions?.Copy(keepKey)
        f.Read = Me.Read
        f.Right = Me.Right
        f.Pattern = Me.Pattern
        f.RecognitionType = Me.RecognitionType
        f.Tag = Me.Tag
        f.Threshold = Me.Threshold
        f.TriggerKey = Me.TriggerKey
        f.TriggerValue = Me.TriggerValue
        f.Top = Me.Top
        f.Type = Me.Type
        f.Attributes.AddRange(Me.Attributes.Copy)
        Return f
    End Function
End Class
