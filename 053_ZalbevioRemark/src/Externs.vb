' Wraps entry points of the native ROORec90.dll library that load a page image and read OMR mark
' grids, image fields and timing-mark ("classic") layouts. Private Declare statements bind the
' native routines, and the public C-prefixed helpers are the only way other code reaches them. The
' field routines take coordinates but no image argument, so the image they act on is held inside
' the native library between CLoadImage and CUnloadImage. Most helpers return the raw Short status
' unchanged; only load and unload turn it into a Boolean.
Imports System.Runtime.InteropServices

Module Externs

#Region "ROORec90.dll external methods"

    Private Declare Function ROOREC_load_image Lib "ROORec90.dll" (ByVal imageFile$, ByVal imagePointer As Integer, ByVal xResolution As Short, ByVal yResolution As Short, ByVal imageWidth As Short, ByVal imageHeight As Short) As Short
    Private Declare Function ROOREC_unload_image Lib "ROORec90.dll" () As Short
    ''' <summary>
    ''' The &lt;In(), Out()&gt; attributes make the marshaller copy values the native code writes
    ''' back into the managed array, so results arrive in the caller's extraArr.
    ''' </summary>
    Private Declare Function ROOREC_check_omr_field Lib "ROORec90.dll" (ByVal NumRows As Short, ByVal NumCols As Short, ByVal Left As Short, ByVal Top As Short, ByVal Right As Short, ByVal Bottom As Short, <[In](), Out()> ByVal extraArr() As Short) As Short
    Private Declare Function ROOREC_check_omr_field_fill Lib "ROORec90.dll" (ByVal NumRows As Short, ByVal NumCols As Short, ByVal Left As Short, ByVal Top As Short, ByVal Right As Short, ByVal Bottom As Short, <[In](), Out()> ByVal extraArr() As Short, <[In](), Out()> ByVal fillArr(,) As Short) As Short
    Private Declare Function ROOREC_check_image_field Lib "ROORec90.dll" (ByVal left As Short, ByVal top As Short, ByVal right As Short, ByVal bottom As Short, ByRef fillValue As Integer) As Short
    ''' <summary>
    ''' xOffset and yOffset are passed ByRef so the native routine can return the computed shift,
    ''' while markArr and extraArr are filled in place.
    ''' </summary>
    Private Declare Function ROOREC_align_omr_field Lib "ROORec90.dll" (ByVal numRows As Short, ByVal numCols As Short, ByVal left As Short, ByVal top As Short, ByVal right As Short, ByVal bottom As Short, ByVal expansion As Short, ByRef xOffset As Short, ByRef yOffset As Short, <[In](), Out()> ByVal markArr(,) As Utilities.rooReadMark, <[In](), Out()> ByVal extraArr() As Short) As Short
    Private Declare Function ROOREC_read_classic Lib "ROORec90.dll" (ByVal NumCols As Short, ByVal colWidth As Single, <[In](), Out()> ByVal PageArr() As Short, <[In](), Out()> ByVal pageTimingArr() As rooReadArea, ByRef numTimingMarks As Short, ByVal startRow As Short, ByVal startCol As Short, ByVal endRow As Short, ByVal endCol As Short) As Short
    Private Declare Function ROOREC_find_classic Lib "ROORec90.dll" (ByVal NumCols As Short, <[In](), Out()> ByVal pageTimingArr() As rooReadArea, ByRef numTimingMarks As Short) As Short
    Private Declare Function ROOREC_get_mark_areas Lib "ROORec90.dll" (ByVal numRows As Short, ByVal numCols As Short, ByVal left As Short, ByVal top As Short, ByVal right As Short, ByVal bottom As Short, ByVal averageWidth As Short, ByVal iAverageHeight As Short, <[In](), Out()> ByVal markArr(,) As Utilities.rooReadMark) As Short
    Private Declare Function ROOREC_search_omr_field Lib "ROORec90.dll" (ByVal Left As Short, ByVal Top As Short, ByVal Right As Short, ByVal Bottom As Short, ByRef numRows As Short, ByRef numCols As Short) As Short
    ''' <summary>
    ''' Instances are marshalled as an array to the native read and find routines, so the four
    ''' Integer fields must keep this order and type; reordering or resizing them would misalign
    ''' every element after the first.
    ''' </summary>
    Public Structure rooReadArea
        Public left, top, Width, Height As Integer
    End Structure

#End Region

#Region "Externs Helpers"

    Public Function CLoadImage(ByVal imageFile As String, ByVal xResolution As Short, ByVal yResolution As Short, ByVal imageWidth As Short, ByVal imageHeight As Short) As Boolean
        ' imagePointer is always passed as 0. A status of 0 gives True and any other status gives
        ' False, so the specific error code is lost.
        Return ROOREC_load_image(imageFile, 0, xResolution, yResolution, imageWidth, imageHeight) = 0
    End Function

    Public Function CUnloadImage() As Boolean
        ' Uses the same status rule as CLoadImage: only 0 counts as success.
        Return ROOREC_unload_image() = 0
    End Function

    Public Function CCheckOMR(ByVal numRows As Short, ByVal numCols As Short, ByVal left As Short, ByVal top As Short, ByVal right As Short, ByVal bottom As Short, ByRef extraArr() As Short) As Short
        ' The array reference is passed as it is, so the caller must supply it already allocated.
        ' Its ByRef here does not let the native side replace it.
        Return ROOREC_check_omr_field(numRows, numCols, left, top, right, bottom, extraArr)
    End Function

    Public Function CCheckOMRFill(ByVal numRows As Short, ByVal numCols As Short, ByVal left As Short, ByVal top As Short, ByVal right As Short, ByVal bottom As Short, ByRef extraArr() As Short, ByRef fillArr(,) As Short) As Short
        Return ROOREC_check_omr_field_fill(numRows, numCols, left, top, right, bottom, extraArr, fillArr)
    End Function

    Public Function CCheckImage(ByVal left As Short, ByVal top As Short, ByVal right As Short, ByVal bottom As Short, ByRef fillValue As Integer) As Short
        Return ROOREC_check_image_field(left, top, right, bottom, fillValue)
    End Function

    Public Function CAlignOMRField(ByVal numRows As Short, ByVal numCols As Short, ByVal left As Short, ByVal top As Short, ByVal right As Short, ByVal bottom As Short, ByVal Expansion As Short, ByRef xOffset As Short, ByRef yOffset As Short, ByRef markArr(,) As Utilities.rooReadMark, ByRef extraArr() As Short) As Short
        ' Expansion and the bounds go in by value. Offsets and both arrays come back through the
        ' caller's variables.
        Return ROOREC_align_omr_field(numRows, numCols, left, top, right, bottom, Expansion, xOffset, yOffset, markArr, extraArr)
    End Function

    Public Function CGetMarksAreas(ByVal numRows As Short, ByVal numCols As Short, ByVal left As Short, ByVal top As Short, ByVal right As Short, ByVal bottom As Short, ByVal averageWidth As Short, ByVal averageHeight As Short, ByRef markArr(,) As Utilities.rooReadMark) As Short
        Return ROOREC_get_mark_areas(numRows, numCols, left, top, right, bottom, averageWidth, averageHeight, markArr)
    End Function

    Public Function CSearchOMR(ByVal left As Short, ByVal top As Short, ByVal right As Short, ByVal bottom As Short, ByRef numRows As Integer, ByRef numCols As Integer) As Integer
        ' CShort throws OverflowException for values outside -32768..32767. For example, numRows =
        ' 40000 fails here before the native search runs.
        Dim rows As Short = CShort(numRows), cols As Short = CShort(numCols)
        Dim retVal As Short = ROOREC_search_omr_field(left, top, right, bottom, rows, cols)
        ' Copies the native row and column counts back, widening them from Short to Integer, so
        ' the caller sees the values found by the search.
        numCols = cols
        numRows = rows
        ' The Short status widens to Integer without changing its value.
        Return retVal
    End Function

    Public Function CFindClassic(ByRef numCols As Short, ByRef pageTimingArr() As Externs.rooReadArea, ByRef numTimingMarks As Short) As Short
        ' The timing marks located on the page come back in pageTimingArr, with their count in
        ' numTimingMarks.
        Return ROOREC_find_classic(numCols, pageTimingArr, numTimingMarks)
    End Function

    Public Function CReadClassic(ByVal numCols As Short, ByVal ColumnWidth As Single, ByRef PageArr() As Short, ByRef pageTimingArr() As Externs.rooReadArea, ByRef numTimingMarks As Short, ByVal startRow As Short, ByVal startCol As Short, ByVal endRow As Short, ByVal endCol As Short) As Short
        ' The start and end row/column limits are passed through unchanged. PageArr and
        ' pageTimingArr are filled in place, like the other array arguments.
        Return ROOREC_read_classic(numCols, ColumnWidth, PageArr, pageTimingArr, numTimingMarks, startRow, startCol, endRow, endCol)
    End Function
#End Region

End Module
