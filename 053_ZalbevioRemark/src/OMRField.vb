' Models an optical mark field laid out as a grid of NumRows by NumCols bubbles. The layout is
' calibrated in one of two ways. Register loads the page image under Template.ImageLock and calls
' Utilities.RegisterOMR. CalculateLayout instead takes bubbles already found, sorts them row by
' row and writes their average size, fill and spacing into Extra. LocateBubble later reads Extra
' to turn a row and column into a rectangle, and IsRegistered checks that Extra has the shape
' CalculateLayout produces. BubbleSearch and Register both pick either a temporary black-and-white
' image or the page image, and both unload the native image and delete the temporary file when
' done.
Imports System.Drawing.Imaging
Imports System.IO
Imports Open.Collections

Public Class OMRField
    Inherits Field

    Public Property Type As Template.OMRFieldType = Template.OMRFieldType.None
    ''' <summary>
    ''' Layout as written by CalculateLayout. Index 0 holds the bubble height, 1 the width and 2 the
    ''' percent filled. Index 3 is the top offset of the first bubble from the field, and 4 its left
    ''' offset. Index 5 is 0, followed by NumCols-1 column deltas, another 0, then NumRows-1 row
    ''' deltas.
    ''' </summary>
    Public ReadOnly Property Extra As New FieldExtra
    Public Property NumRows As Short
    Public Property NumCols As Short
    Public Property StartRow As Short
    Public Property RowGap As Short
    Public Property StartCol As Short
    Public Property ColGap As Short
    Public Property LinkGroup As Integer
    Public Property LinkStart As Boolean
    ''' <summary>
    ''' The two Short values are promoted to Integer for the product, which is then narrowed back to
    ''' Short on return.
    ''' </summary>
    Public ReadOnly Property NumMarks As Short
        Get
            Return Me.NumCols * Me.NumRows
        End Get
    End Property


    Public Sub New()
        MyBase.New()
        Me._RecognitionType = Template.RecognitionType.OMR
        Me.Threshold = ThresholdDefault.OMR
    End Sub

    ''' <summary>
    ''' Keeps both the link settings and the keys, so the result matches the original, unlike the
    ''' default Copy.
    ''' </summary>
    Public Function Clone() As OMRField
        Return Me.Copy(True, True)
    End Function

    ''' <summary>
    ''' Without keepLink the copy leaves its link group (LinkGroup 0, LinkStart False). Without
    ''' keepKey it gets a new GUID key, and question keys follow the same flag. Extra, DB and
    ''' Questions are copied through their own Copy.
    ''' </summary>
    Public Function Copy(Optional keepLink As Boolean = False, Optional keepKey As Boolean = False) As OMRField
        Dim f As New OMRField
        f.Bottom = Me.Bottom
        f.ColGap = Me.ColGap
        f.DataType = Me.DataType
        f._DB = Me.DB?.Copy()
        f._Extra = Me.Extra?.Copy()
        f.FieldName = Me.FieldName
        f.Key = If(keepKey, Me.Key, System.Guid.NewGuid.ToString)
        f.Left = Me.Left
        f.LinkGroup = If(keepLink, Me.LinkGroup, 0)
        f.LinkStart = keepLink AndAlso Me.LinkStart
        f.NumCols = Me.NumCols
        f.NumRows = Me.NumRows
        f.Orientation = Me.Orientation
        f.Pattern = Me.Pattern
        f._Questions = Me.Questions?.Copy(keepKey)
        f.Read = Me.Read
        f.RecognitionType = Me.RecognitionType
        f.Right = Me.Right
        f.RowGap = Me.RowGap
        f.StartCol = Me.StartCol
        f.StartRow = Me.StartRow
        f.Tag = Me.Tag
        f.Threshold = Me.Threshold
        f.TriggerKey = Me.TriggerKey
        f.TriggerValue = Me.TriggerValue
        f.Top = Me.Top
        f.Type = Me.Type
        f.Attributes.AddRange(Me.Attributes.Copy)
        Return f
    End Function

    ''' <summary>
    ''' Search for bubbles in image
    ''' </summary>
    ''' <param name="numCols">Number of cols found</param>
    ''' <param name="numRows">Number of rows found</param>
    ''' <param name="result">Return value from CSearchOMR</param>
    Public Function BubbleSearch(ByRef numCols As Short, ByRef numRows As Short, ByRef result As Short) As Boolean
        Dim bwDelete As Boolean = Nothing
        Dim imageFile2 As String = String.Empty

        Try
            Dim p As Page = Utilities.GetPage(Me, True)

            ' A non-existent or empty converted path falls back to the page image, and only a real
            ' converted file is flagged for deletion.
            If (p.DropOutColor <> DropColor.None) Then
                imageFile2 = Utilities.ConvertToBW(p)
            End If
            If Not System.IO.File.Exists(imageFile2) Then
                imageFile2 = p.ImageFile
            Else
                bwDelete = True
            End If

            If Utilities.LoadImage(imageFile2, CShort(p.XDPI), CShort(p.YDPI), CShort(p.ImageWidth), CShort(p.ImageHeight)) Then
                ' CSearchOMR fills numRows and numCols through the ByRef arguments. Its status
                ' code is handed back in result, and only 0 counts as success.
                result = CShort(Externs.CSearchOMR(Me.Left, Me.Top, Me.Right, Me.Bottom, numRows, numCols))
                Return (result = 0)
            End If

            Return False
        Catch e As Exception
            Throw
        Finally
            Externs.CUnloadImage()
            If bwDelete AndAlso System.IO.File.Exists(imageFile2) Then
                System.IO.File.Delete(imageFile2)
            End If
        End Try
    End Function


    ''' <summary>
    ''' Calculates the coordinates (coordinate system set by the dpiUnits argument) for the corners for
    ''' the specified bubble.
    ''' </summary>
    ''' <param name="colIndex">Column the bubble is in</param>
    ''' <param name="rowIndex">Row the bubble is in</param>
    ''' <param name="top">top edge (in dpiUnits coordinate system)</param>
    ''' <param name="left">left edge (in dpiUnits coordinate system)</param>
    ''' <param name="bottom">bottom edge (in dpiUnits coordinate system)</param>
    ''' <param name="right">right edge (in dpiUnits coordinate system)</param>
    Public Function LocateBubble(colIndex As Integer, rowIndex As Integer, ByRef top As Integer, ByRef left As Integer, ByRef bottom As Integer, ByRef right As Integer, Optional dpiUnits As Integer = 100, Optional margin As Integer = 0) As Boolean
        Utilities.GetPage(Me, True)
        Dim pageDpi As Integer = 100
        ' Field coordinates are treated as 100 dpi, so dpiUnits 300 gives a scale of 3.
        Dim scale As Double = dpiUnits / pageDpi

        ' Non-OMR fields have no bubble grid, so the whole field rectangle is returned, scaled,
        ' and the indexes are not checked.
        If (Me.RecognitionType <> Template.RecognitionType.OMR) Then
            top = CInt(Me.Top * scale + margin)
            left = CInt(Me.Left * scale - margin)
            bottom = CInt(Me.Bottom * scale + margin)
            right = CInt(Me.Right * scale - margin)
            Return True
        End If

        ' Indexes are zero-based and must lie inside the grid, otherwise an ArgumentException is
        ' thrown.
        If ((colIndex >= Me.NumCols) OrElse (colIndex < 0) OrElse (rowIndex >= Me.NumRows) OrElse (rowIndex < 0)) Then
            Throw New ArgumentException(My.Resources.ExceptionInvalidCoordinate)
        End If

        Dim extra As Short() = Me.Extra.ToArray

        ' The left offset plus the deltas from extra(5) onward. extra(5) is 0, so column 0 adds
        ' nothing, column 1 adds the first delta, and so on. Example: Left 200, offset 10, first
        ' delta 30, colIndex 1, width 20 gives left 240 and right 260.
        Dim x As Integer = extra(4)
        For c As Integer = 1 To colIndex + 1
            x += extra(4 + c)
        Next
        left = Me.Left + x
        right = left + extra(1)

        ' The same walk for rows, starting at the 0 that follows the column deltas at extra(5 +
        ' NumCols).
        Dim y As Integer = extra(3)
        For c As Integer = 1 To rowIndex + 1
            y += extra(4 + Me.NumCols + c)
        Next

        top = Me.Top + y
        bottom = top + extra(0)

        ' Scaling is applied after the offsets are summed. Here left and top move out by margin
        ' and right and bottom move out by margin, so the box grows on every side. At scale 3 with
        ' margin 5, left 240 becomes 715.
        bottom = CInt(bottom * scale + margin)
        left = CInt(left * scale - margin)
        right = CInt(right * scale + margin)
        top = CInt(top * scale - margin)
        Return True
    End Function


    ''' <summary>
    ''' The layout counts as registered only when Extra has exactly NumCols + NumRows + 5 entries,
    ''' as CalculateLayout writes, and the height, width and fill values are all positive.
    ''' </summary>
    Public Function IsRegistered() As Boolean
        Return (Me.Extra.Count = (Me._NumCols + Me._NumRows + 5)) _
           AndAlso (Me.Extra(0) > 0) _
           AndAlso (Me.Extra(1) > 0) _
           AndAlso (Me.Extra(2) > 0)
    End Function

    Public Function Align() As Boolean
        ' The page is aligned on a disposable copy, so the real page is not changed. Only this
        ' field's bounds are taken back.
        Using p As Page = Me.Fields.Page.Copy(False, False)
            If p.Align Then
                ' The same ReturnIndex is used to find the matching field in the copied page's
                ' ordered field collection.
                Dim f As Field = DirectCast(p.Fields, OrderedDictionary(Of String, Field))(Me.ReturnIndex)

                Me.Left = f.Left
                Me.Right = f.Right
                Me.Top = f.Top
                Me.Bottom = f.Bottom

                Return True
            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Autocalibrates the field pattern of X bubbles and Y bubbles
    ''' </summary>
    Public Function Register() As Integer
        Dim p = Utilities.GetPage(Me, True)
        Dim imageFile2 As String = String.Empty
        Dim bwDelete As Boolean = Nothing
        If Not (p.DropOutColor = DropColor.None) Then
            imageFile2 = Utilities.ConvertToBW(p)
        End If

        ' The same temp-file and shared-image handling as Register in ImageField. A Return from
        ' inside the Try still runs the Finally, so the image is unloaded and the temp file
        ' removed.
        SyncLock (Template.ImageLock)
            Try
                If Not System.IO.File.Exists(imageFile2) Then
                    imageFile2 = p.ImageFile
                Else
                    bwDelete = True
                End If
                If Utilities.LoadImage(imageFile2, CShort(p.XDPI), CShort(p.YDPI), CShort(p.ImageWidth), CShort(p.ImageHeight)) Then
                    Return Utilities.RegisterOMR(Me, True)
                End If
            Finally
                Externs.CUnloadImage()
                If (bwDelete AndAlso System.IO.File.Exists(imageFile2)) Then
                    System.IO.File.Delete(imageFile2)
                End If
            End Try
        End SyncLock

        ' Reached when the image could not be loaded.
        Return 0
    End Function

    ''' <summary>
    ''' Mult, Grid and Rank count one choice per column when horizontal and per row when vertical;
    ''' any other orientation falls through to 0. Add and List count every bubble, Boolean and
    ''' Binary count 2, and other types count 0.
    ''' </summary>
    Friend Function ChoiceCount() As Integer
        Select Case Type
            Case Template.OMRFieldType.Mult, Template.OMRFieldType.Grid, Template.OMRFieldType.Rank
                Select Case Orientation
                    Case Template.FieldOrientation.Horizontal
                        Return _NumCols
                    Case Template.FieldOrientation.Vertical
                        Return _NumRows
                End Select
            Case Template.OMRFieldType.Add, Template.OMRFieldType.List
                Return Me.NumMarks
            Case Template.OMRFieldType.Boolean, Template.OMRFieldType.Binary
                Return 2
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Calculates the field layout (bubble size, offsets and row and column deltas) from the bubbles found.
    ''' </summary>
    ''' <param name="bubbles">List of bubbles in the form of a collection.</param>
    ''' <returns>True or False.  True indicates that the field was layed out sucessfully.</returns>
    Public Function CalculateLayout(bubbles As Bubbles) As Boolean

        ' The bubbles must match the grid exactly. Example: a 3-column, 2-row field needs 6
        ' bubbles.
        If (bubbles Is Nothing) OrElse (bubbles.Count <> Me.NumMarks) OrElse (bubbles.Count = 0) Then
            Throw New InvalidOperationException(My.Resources.ExceptionInvalidNumberOfBubbles)
        End If

        ' Bubbles must be in row-major order before the index arithmetic below can pick the first
        ' bubble of each row and column.
        If Not ReorderBubbles(bubbles) Then
            Return False
        End If

        Dim pct_filled As Double = Nothing
        Dim bbl_width As Double = Nothing
        Dim bbl_height As Double = Nothing

        ' Height, width and percent filled are averaged over all bubbles and rounded to Short when
        ' stored.
        For Each b As Bubble In bubbles
            bbl_height += (b.Height)
            bbl_width += (b.Width)
            pct_filled += (b.PercentFilled)
        Next
        bbl_height = bbl_height / bubbles.Count
        bbl_width = bbl_width / bubbles.Count
        pct_filled = pct_filled / bubbles.Count

        ' The upper bound is NumCols + NumRows + 4, giving NumCols + NumRows + 5 slots. A 3-by-2
        ' grid gets 10: slots 6 and 7 hold column deltas, slot 8 is 0 and slot 9 holds the row
        ' delta.
        Dim extra As Short() = New Short(_NumCols + _NumRows + 4) {}

        Dim len As Short
        extra(0) = CShort(bbl_height)
        extra(1) = CShort(bbl_width)
        extra(2) = CShort(pct_filled)
        extra(3) = CShort(bubbles(0).Top - Me.Top)
        extra(4) = CShort(bubbles(0).Left - Me.Left)
        extra(5) = 0
        ' Column deltas come from the first row only: each bubble's Left minus its left
        ' neighbour's Left.
        For c As Integer = 1 To _NumCols - 1
            len = CShort(bubbles(c).Left - bubbles(c - 1).Left)
            extra(c + 5) = len
        Next
        'put a zero at the beginning of the terminor for the horizontal deltas
        extra(5 + _NumCols) = 0

        Dim pos As Integer = 5 + _NumCols
        ' Stepping by NumCols visits the first bubble of each row after the first. Each delta is
        ' that bubble's Top minus the first bubble of the row above.
        For c As Integer = _NumCols To (_NumRows * _NumCols - 1) Step _NumCols
            len = CShort(bubbles(c).Top - bubbles(c - _NumCols).Top)
            pos += 1
            extra(pos) = len
        Next

        Me.Extra.Clear()
        Me.Extra.AddRange(extra)

        ' True only when the stored list has the length that IsRegistered and LocateBubble expect.
        Return (Me.Extra.Count = (5 + _NumCols + _NumRows))
    End Function

    ''' <summary>
    ''' Sorts the bubbles in place, row by row and left to right within each row. The passed
    ''' collection is emptied and refilled with copies.
    ''' </summary>
    Private Function ReorderBubbles(bubbles As Bubbles) As Boolean
        'sort the bubbles properly
        'algorithm:
        'find min top, then all whose top is < this min bottom are in the top row
        'sort top row on X
        'pick highest min top of remaining, find all above it, sort etc, etc
        Dim newbubbles As New Bubbles
        Dim list As New List(Of Integer)
        Dim ymin As Integer
        Dim ymindex As Integer
        ' Each pass takes one bubble. It finds the topmost remaining bubble, treats every bubble
        ' whose Top is above that bubble's Bottom as being in the same row, and moves the leftmost
        ' of them.
        While bubbles.Any
            ymin = -1
            For i As Integer = 0 To bubbles.Count - 1
                If (bubbles(i).Top < ymin) OrElse (ymin = -1) Then
                    ymin = bubbles(i).Top
                    ymindex = i
                End If
            Next
            ' Using the topmost bubble's Bottom as the cut-off lets bubbles in one row differ
            ' slightly in Top and still be grouped together.
            ymin = bubbles(ymindex).Bottom
            list.Clear()
            For i As Integer = 0 To bubbles.Count - 1
                If bubbles(i).Top < ymin Then
                    list.Add(i)
                End If
            Next
            ymin = -1
            For Each index As Integer In list
                ' -1 acts as a sentinel for "no candidate yet", both for the Top search and for
                ' this Left search.
                If (bubbles(index).Left < ymin) OrElse (ymin = -1) Then
                    ymin = bubbles(index).Left
                    ymindex = index
                End If
            Next
            newbubbles.Add(bubbles(ymindex).Copy)
            bubbles.RemoveAt(ymindex)
        End While
        ' Only copies are added back, in the new order. Success means the count still equals
        ' NumMarks.
        bubbles.AddRange(newbubbles)
        Return (bubbles.Count = Me.NumMarks)
    End Function

End Class
