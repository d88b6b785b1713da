' Defines a field that reads a barcode from a region of the page, adding barcode settings to the
' shared field data. The constructor marks the field for barcode recognition, and Copy duplicates
' every setting into a new instance. The field's own settings are Type, NumCols, Distance, Length
' and Delimiter.
Imports System.Drawing.Imaging

Public Class BarcodeField
    Inherits Field
    Public Property Type As Template.BarcodeFieldType = Template.BarcodeFieldType.None
    Public Property NumCols As Short
    Public Property Distance As Short
    Public Property Length As Short
    Public Property Delimiter As String

    ''' <summary>
    ''' Creates a new barcode field
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me._RecognitionType = Template.RecognitionType.Barcode
    End Sub


    ''' <summary>
    ''' Copies every setting into a new field. Key gets a fresh GUID unless keepKey is True, and the
    ''' same flag is passed to the question copies so their keys follow the same rule. DB and
    ''' Questions are copied through their own Copy only when present, otherwise they stay Nothing.
    ''' Trigger settings are always carried over.
    ''' </summary>
    Public Function Copy(Optional keepKey As Boolean = False) As BarcodeField
        Dim f As New BarcodeField
        f.Bottom = Me.Bottom
        f.DataType = Me.DataType
        f._DB = Me.DB?.Copy()
        f.Delimiter = Me.Delimiter
        f.Distance = Me.Distance
        f.FieldName = Me.FieldName
        f.Key = If(keepKey, Me.Key, System.Guid.NewGuid.ToString)
        f.Left = Me.Left
        f.Length = Me.Length
        f.NumCols = Me.NumCols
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
