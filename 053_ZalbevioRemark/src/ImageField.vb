' Defines an image field that can clip a page region to a file and optionally detect a fill value
' by registering against the page image. Register picks an image file, converting it to black and
' white first when the page uses a dropout colour. It then loads that image into the shared native
' image state under Template.ImageLock and stores the outcome through Utilities.RegisterImage.
' IsRegistered reports whether that step is still needed, judged by FillValue.
Imports System.Drawing.Imaging
Imports System.IO

Public Class ImageField
    Inherits Field

    Public Property Type As Template.ImageFieldType = Template.ImageFieldType.None
    Public Property AutoDetect As Boolean
    Public Property ClipCompression As Template.ImageClipCompression = Template.ImageClipCompression.Group4
    Public Property ClipType As Template.ImageClipType = Template.ImageClipType.TIF
    Public Property ClipFile As String = String.Empty
    Public Property ClipAddColumn As Boolean
    Public Property FillPrompt As Boolean
    Public Property DefaultFill As String = String.Empty
    Public Property AutoIncrement As Boolean
    Public Property AutoIncrementSpansTemplates As Boolean
    ''' <summary>
    ''' -1 means no value has been detected yet, and IsRegistered relies on that sentinel.
    ''' </summary>
    Public Property FillValue As Integer = -1

    Public Sub New()
        MyBase.New()
        Me._RecognitionType = Template.RecognitionType.Image
        Me.Threshold = ThresholdDefault.Image
    End Sub


    ''' <summary>
    ''' keepLink decides whether TriggerKey and TriggerValue survive; without it both become empty
    ''' strings, so the copy is not tied to the original trigger. keepKey keeps Key and question
    ''' keys, otherwise Key becomes a new GUID.
    ''' </summary>
    Public Function Copy(Optional keepLink As Boolean = False, Optional keepKey As Boolean = False) As ImageField
        Dim f As New ImageField
        f.AutoDetect = Me.AutoDetect
        f.AutoIncrement = Me.AutoIncrement
        f.AutoIncrementSpansTemplates = Me.AutoIncrementSpansTemplates
        f.Bottom = Me.Bottom
        f.ClipAddColumn = Me.ClipAddColumn
        f.ClipCompression = Me.ClipCompression
        f.ClipFile = Me.ClipFile
        f.ClipType = Me.ClipType
        f.DataType = Me.DataType
        f._DB = Me.DB?.Copy()
        f.DefaultFill = Me.DefaultFill
        f.FieldName = Me.FieldName
        f.FillPrompt = Me.FillPrompt
        f.FillValue = Me.FillValue
        f.Key = If(keepKey, Me.Key, System.Guid.NewGuid.ToString)
        f.Left = Me.Left
        f.TriggerKey = If(keepLink, Me.TriggerKey, String.Empty)
        f.TriggerValue = If(keepLink, Me.TriggerValue, String.Empty)
        f.Orientation = Me.Orientation
        f.Pattern = Me.Pattern
        f._Questions = Me.Questions?.Copy(keepKey)
        f.Read = Me.Read
        f.RecognitionType = Me.RecognitionType
        f.Right = Me.Right
        f.Tag = Me.Tag
        f.Threshold = Me.Threshold
        f.Top = Me.Top
        f.Type = Me.Type
        f.Attributes.AddRange(Me.Attributes.Copy)
        Return f
    End Function


    ''' <summary>
    ''' A field that does not auto-detect counts as registered at once; an auto-detect field counts
    ''' as registered only after FillValue has moved above -1.
    ''' </summary>
    Public Function IsRegistered() As Boolean
        Return (Not Me.AutoDetect) OrElse (Me.FillValue > -1)
    End Function

    Public Function Register() As Integer
        ' Nothing converts to 0 for an Integer return, so non-auto-detect fields report 0 without
        ' touching the image.
        If Not Me.AutoDetect Then
            Return Nothing
        End If

        Dim imageFile2 As String = String.Empty
        Dim bwDelete As Boolean = Nothing

        Dim p = Utilities.GetPage(Me, True)
        ' ConvertToBW is called only for dropout pages. If it produced no existing file, the
        ' page's own image is used and nothing is deleted afterwards.
        If Not (p.DropOutColor = DropColor.None) Then
            imageFile2 = Utilities.ConvertToBW(p)
        End If

        If Not System.IO.File.Exists(imageFile2) Then
            imageFile2 = p.ImageFile
        Else
            bwDelete = True
        End If

        Dim result As Integer = Nothing

        ' The loaded image is shared native state, so load, register and unload happen under one
        ' lock. The Finally block always unloads and removes the temporary black-and-white file,
        ' even if registration throws.
        SyncLock (Template.ImageLock)
            Try
                If Utilities.LoadImage(imageFile2, CShort(p.XDPI), CShort(p.YDPI), CShort(p.ImageWidth), CShort(p.ImageHeight)) Then
                    result = Utilities.RegisterImage(Me)
                End If
            Finally
                Externs.CUnloadImage()
                If (bwDelete AndAlso System.IO.File.Exists(imageFile2)) Then
                    System.IO.File.Delete(imageFile2)
                End If
            End Try
        End SyncLock

        Return result
    End Function
End Class
