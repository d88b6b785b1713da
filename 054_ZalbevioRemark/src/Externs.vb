Imports System.Runtime.InteropServices

''' <summary>
''' Allows ROORec dll functions to be called from any .NET language
''' </summary>
''' <remarks></remarks>
Module Externs
#Region "ROORec81.DLL Declares"

    ''' <summary>Load an image for reading. This image will stay loaded until the next THERE goes to play with this one. This needs to be done once for a took, including its ExtraArr. The ExtraArr is done only once, by passing in a device number of 0.</summary>
    ''' <param name="sImageName">REQUIRED. File Name (.TIF file) of image to be loaded.</param>
    ''' <param name="lImagePointer">REQUIRED. Windows Handle of the image to be loaded.</param>
    ''' <param name="iXResolution">REQUIRED. The resolution of the image file in the X direction. Will be used to calculate OMR.</param>
    ''' <param name="iYResolution">REQUIRED. The resolution of the image file in the Y direction. Will be used to calculate OMR.</param>
    ''' <param name="iImageWidth">REQUIRED. Image's width in Pixels.</param>
    ''' <param name="iImageHeight">REQUIRED. Image's height in pixels.</param>
    ''' <returns></returns>
    ''' <remarks>When the image is successfully loaded, an ExtraArr is created for the form. This array will not be destroyed until another image is loaded. When an error occurs, Error.Message will be filled out only if the program is running inside the compiler. The error message will not be available to a distributed program. In such a case, the HError number will be returned, which can be resolved using a help file, available if requested.</remarks>
    <DllImport("ROORec81.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Function ROOREC_load_image(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef sImageName As String, ByVal lImagePointer As Integer, ByVal iXResolution As Short, _
                                       ByVal iYResolution As Short, ByVal iImageWidth As Short, ByVal iImageHeight As Short) As Short
    End Function

    ''' <summary>Used to unload an image and free the image memory for reuse.</summary>
    ''' <returns></returns>
    ''' <remarks><para>When the image is successfully unloaded and memory freed, all fields are freed.
    ''' </para><para>       
    ''' When an error occurs, Error.Message will be available only if the program is running in the compiler. Error.Message will not be available to a distributed program. In such a case, the HError number will be returned, which can be resolved using the help file.</para></remarks>
    <DllImport("ROORec81.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Function ROOREC_unload_image() As Short
    End Function

    ''' <summary>Check the fill on a field of alternating rows and columns OMR rectangles. ROOREC_load_image() must be called before ROOREC_check_omr_field().</summary>
    ''' <param name="iNumRows">REQUIRED. Number of rows of dots to be checked.</param>
    ''' <param name="iNumCols">REQUIRED. Number of columns of dots to be checked.</param>
    ''' <param name="iLeft">WARNING ANSI counting rules. Left bounds of the area to be checked.</param>
    ''' <param name="iTop">WARNING ANSI counting rules. Top bounds of the area to be checked.</param>
    ''' <param name="iRight">WARNING ANSI counting rules. Right bounds of the area to be checked.</param>
    ''' <param name="iBottom">WARNING ANSI counting rules. Bottom bounds of the area to be checked.</param>
    ''' <param name="iExtraArr">Array containing crossing points. Array should be dimensioned (1 to (iBottom – iTop), 1 to iNumRows). Array will contain the number of crossing points (0 or 1) as the index value.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DllImport("ROORec81.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Function ROOREC_check_omr_field(ByVal iNumRows As Short, ByVal iNumCols As Short, ByVal iLeft As Short, ByVal iTop As Short, _
                                            ByVal iRight As Short, ByVal iBottom As Short, <[In](), Out()> ByVal iExtraArr() As Short) As Short
    End Function

    ''' <summary>Check the fill on a field of alternating rows and columns OMR rectangles. ROOREC_load_image() must be called before ROOREC_check_omr_field_fill().</summary>
    ''' <param name="iNumRows">REQUIRED. Number of rows of dots to be checked.</param>
    ''' <param name="iNumCols">REQUIRED. Number of columns of dots to be checked.</param>
    ''' <param name="iLeft">WARNING ANSI counting rules. Left bounds of the area to be checked.</param>
    ''' <param name="iTop">WARNING ANSI counting rules. Top bounds of the area to be checked.</param>
    ''' <param name="iRight">WARNING ANSI counting rules. Right bounds of the area to be checked.</param>
    ''' <param name="iBottom">WARNING ANSI counting rules. Bottom bounds of the area to be checked.</param>
    ''' <param name="iExtraArr">Array containing crossing points. Array should be dimensioned (1 to (iBottom – iTop), 1 to iNumRows). Array will contain the number of crossing points (0 or 1) as the index value.</param>
    ''' <param name="iFillArr">Two dimensional array containing the number of filled columns per row. Array should be dimensioned (1 to iNumRows, 1 to (iBottom – iTop)). Array will contain a 1 if a column has a black pixel within this row in the row defined by its index.</param>
    ''' <returns></returns>
    ''' <remarks>When successful, an iExtraArr and an iFillArr should be created for the specified OMR field.</remarks>
    <DllImport("ROORec81.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Function ROOREC_check_omr_field_fill(ByVal iNumRows As Short, ByVal iNumCols As Short, ByVal iLeft As Short, ByVal iTop As Short, _
                                                 ByVal iRight As Short, ByVal iBottom As Short, <[In](), Out()> ByVal iExtraArr() As Short, _
                                                 <[In](), Out()> ByVal iFillArr(,) As Short) As Short
    End Function

    ''' <summary>Check whether ROOREC_load_image() must be loaded. ROOREC_load_image() must be called before ROOREC_check_image_field().</summary>
    ''' <param name="iLeft"></param>
    ''' <param name="iTop"></param>
    ''' <param name="iRight"></param>
    ''' <param name="iBottom"></param>
    ''' <param name="lFillValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DllImport("ROORec81.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Function ROOREC_check_image_field(ByVal iLeft As Short, ByVal iTop As Short, ByVal iRight As Short, ByVal iBottom As Short, ByRef lFillValue As Integer) As Short
    End Function

    ''' <summary>Align OMR dots in a field using the timing marks for the first few blocks for deskewing. ROOREC_load_image() must be called before ROOREC_align_omr_field().</summary>
    ''' <param name="iNumRows">REQUIRED. Number of rows of dots to be checked starting (and including) iTop.</param>
    ''' <param name="iNumCols">REQUIRED. Number of columns of dots to be checked starting (and including) iLeft.</param>
    ''' <param name="iLeft">WARNING ANSI counting rules. Left bounds of the area to be checked.</param>
    ''' <param name="iTop">WARNING ANSI counting rules. Top bounds of the area to be checked.</param>
    ''' <param name="iRight">WARNING ANSI counting rules. Right bounds of the area to be checked.</param>
    ''' <param name="iBottom">WARNING ANSI counting rules. Bottom bounds of the area to be checked.</param>
    ''' <param name="iExpansion"></param>
    ''' <param name="iXOffset">Skew angle (in degrees) that the printed OMR dots in the field are offset from being parallel to the underlying dot space.</param>
    ''' <param name="iYOffset"></param>
    ''' <param name="eMarkArr"></param>
    ''' <param name="iExtraArr"></param>
    ''' <returns></returns>
    ''' <remarks>We have 1 to preserve textual compatibility.</remarks>
    <DllImport("ROORec81.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Function ROOREC_align_omr_field(ByVal iNumRows As Short, ByVal iNumCols As Short, ByVal iLeft As Short, ByVal iTop As Short, _
                                            ByVal iRight As Short, ByVal iBottom As Short, ByVal iExpansion As Short, _
                                            ByRef iXOffset As Short, ByRef iYOffset As Short, _
                                            <[In](), Out()> ByVal eMarkArr(,) As Utilities.rooReadMark, <[In](), Out()> ByVal iExtraArr() As Short) As Short
    End Function


    ''' <summary>
    ''' Read a non form classic scanform page, starting at clsXXXX tic marks. A classic RED mark is assumed.
    ''' </summary>
    ''' <param name="iNumColumns">The number of ANSI columns on the page (The document used does not matter)</param>
    ''' <param name="oPageTimingArr">Array containing the tic marks for a form. The array must be dimensioned 0 – (2 * iNumColumns), 0 – (3 * LastRow).</param>
    ''' <param name="iNumTimingMarks">Number of timing marks in the oPageTimingArr array.</param>
    ''' <returns></returns>
    ''' <remarks>When successful, a filled out oPageTimingArr and iNumTimingMarks should be created.</remarks>
    <DllImport("ROORec81.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Function ROOREC_find_classic( _
        ByVal iNumColumns As Short, _
        <[In](), Out()> ByVal oPageTimingArr() As Page.rooReadArea, _
        ByRef iNumTimingMarks As Short) As Short
    End Function


    ''' <summary>
    ''' Read a non form classic scanform page, starting at clsXXXX tic marks. A classic RED mark is assumed.
    ''' </summary>
    ''' <param name="iNumColumns">The number of ANSI columns on the page (The document used does not matter)</param>
    ''' <param name="sngColumnWidth">The common width of all ANSI columns</param>
    ''' <param name="iPageArr">A two dimensional array containing the starting tic marks of each column. The index value is the number of timing tic marks in each column of (0 – iNumRows-1, 0 – columns). The array must be dimensioned 0 to iNumColumns, to accommodate 1 to iNumColumns+iNumColumns-1, 0 to (LastRow – 1).</param>
    ''' <param name="oPageTimingArr">Array containing the tic marks for a form. The array must be dimensioned 0 – (2 * iNumColumns), 0 – (3 * LastRow).</param>
    ''' <param name="iNumTimingMarks">Number of timing marks in the oPageTimingArr array.</param>
    ''' <param name="iStartRow">Starting row delimiting the start point of the contained section in terms of ANSI rows and columns. We using only the iStartRow parameter. This parameter is the LastRow (1-based) of the section just read in and returned by iEndRow.</param>
    ''' <param name="iStartCol">Starting column delimiting the start point of the contained section in terms of ANSI rows and columns. To return to the left edge of the page, specify iStartCol as 1 (otherwise this tells us to skip the first iStartCol - 1 columns). This parameter is the LastCol (1-based) of the section just read in and returned by iEndCol.</param>
    ''' <param name="iEndRow">Ending Row delimiting the end point of the contained section in terms of ANSI rows and columns and is returned and 1-based.</param>
    ''' <param name="iEndCol">Ending Column delimiting the end point of the contained section in terms of ANSI rows and columns and is returned and 1-based.</param>
    ''' <returns></returns>
    ''' <remarks>When successful, a filled out oPageTimingArr, iPageArr, and iNumTimingMarks should be created.</remarks>
    <DllImport("ROORec81.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Function ROOREC_read_classic( _
        ByVal iNumColumns As Short, _
        ByVal sngColumnWidth As Single, _
        <[In](), Out()> ByVal iPageArr As Short(), _
        <[In](), Out()> ByVal oPageTimingArr() As Page.rooReadArea, _
        ByRef iNumTimingMarks As Short, _
        ByVal iStartRow As Short, _
        ByVal iStartCol As Short, _
        ByRef iEndRow As Short, _
        ByRef iEndCol As Short) As Short
    End Function

    ''' <summary>
    ''' Finds the mark areas on an OMR field. Another way of doing this might be with the Mark routines, passing them a null mark line. Would be a little slower execution, but compatible with the rest of the mark routines. They’re all null field capable I believe. I believe there would be no performance difference here. If we just wanted to find mark (as in get you the top, left, bottom, right, not the count, density and average mark darkness), then we could pass null lines, strings, boxes to the Mark product, and they should return the top, left, bottom, right. (and a bunch of other stuff you don’t want).
    ''' </summary>
    ''' <param name="iNumRows">REQUIRED. Number of rows of dots to locate start point.</param>
    ''' <param name="iNumCols">REQUIRED. Number of columns of dots to locate start point.</param>
    ''' <param name="iLeft">WARNING ANSI counting rules. Left bounds of the area to be checked.</param>
    ''' <param name="iTop">WARNING ANSI counting rules. Top bounds of the area to be checked.</param>
    ''' <param name="iRight">WARNING ANSI counting rules. Right bounds of the area to be checked.</param>
    ''' <param name="iBottom">WARNING ANSI counting rules. Bottom bounds of the area to be checked.</param>
    ''' <param name="iAverageWidth"></param>
    ''' <param name="iAverageHeight"></param>
    ''' <param name="eMarkArr">Two-dimensional array containing points to fill. Array should be dimensioned (iNumRows, 2 * iNumCols).</param>
    ''' <returns></returns>
    ''' <remarks>When successful, an eMarkArr filled with row, column, left, and right points is created.</remarks>
    <DllImport("ROORec81.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Function ROOREC_get_mark_areas(ByVal iNumRows As Short, ByVal iNumCols As Short, ByVal iLeft As Short, ByVal iTop As Short, _
                                           ByVal iRight As Short, ByVal iBottom As Short, ByVal iAverageWidth As Short, _
                                           ByVal iAverageHeight As Short, <[In](), Out()> ByVal eMarkArr(,) As Utilities.rooReadMark) As Short
    End Function


#End Region

#Region "Functions that call into rooREC81.DLL"

    ''' <inheritdoc cref="ROOREC_load_image"/>
    Public Function CLoadImage(ByVal ImageName As String, ByVal XResolution As Short, ByVal YResolution As Short, _
                                 ByVal ImageWidth As Short, ByVal ImageHeight As Short) As Boolean
        ' The image is passed by file name only; the handle argument is always 0 here. The load
        ' state lives in the native library, so it must come before any check, align or read call
        ' and stays in place until the next load or unload.
        Try
            ' Only a native return of 0 counts as success. Any other code becomes False and its
            ' number is lost, so a caller needing the HError value must call the declaration
            ' directly. The name goes as a byref ANSI buffer of this local copy, so whatever the
            ' library writes there never reaches the caller's string. Characters outside the
            ' system ANSI code page cannot survive that conversion.
            Return (ROOREC_load_image(ImageName, 0, XResolution, YResolution, ImageWidth, ImageHeight) = 0)
        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace, so DllNotFoundException,
            ' EntryPointNotFoundException or BadImageFormatException from a missing or
            ' wrong-bitness ROORec81.dll reach the caller unchanged.
            Throw
        End Try
    End Function

    ''' <inheritdoc cref="ROOREC_unload_image"/>
    Public Function CUnloadImage() As Boolean
        ' This frees every field tied to the loaded image. Arrays filled by earlier calls keep
        ' their managed contents, but no further check call should run until another image is
        ' loaded.
        Try
            ' As with loading, only 0 maps to True, and the native code is discarded.
            Return (ROOREC_unload_image() = 0)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <inheritdoc cref="ROOREC_check_omr_field"/>
    Public Function CCheckOMR(ByVal NumRows As Short, ByVal NumCols As Short, ByVal Left As Short, ByVal Top As Short, _
                                ByVal Right As Short, ByVal Bottom As Short, ByRef ExtraArr() As Short) As Short
        ' Unlike load and unload, the native return code is handed back as is. Callers interpret
        ' it themselves.
        Try
            ' Only a pointer to the first element crosses the boundary, and no length is passed.
            ' ExtraArr must therefore already be allocated to the size the declaration describes,
            ' and results appear in the caller's array because of the In/Out marshalling.
            Return ROOREC_check_omr_field(NumRows, NumCols, Left, Top, Right, Bottom, ExtraArr)

        Catch ex As Exception
            ' Because the declarations set SetLastError, a caller wanting the Win32 error must
            ' read Marshal.GetLastWin32Error straight after this returns, before any other interop
            ' call.
            Throw
        End Try
    End Function

    ''' <inheritdoc cref="ROOREC_check_omr_field_fill"/>
    Public Function CCheckOMRFill(ByVal NumRows As Short, ByVal NumCols As Short, ByVal Left As Short, ByVal Top As Short, _
                                  ByVal Right As Short, ByVal Bottom As Short, ByRef ExtraArr() As Short, ByRef FillArr(,) As Short) As Short
        ' Bounds and counts are 16-bit. With integer overflow checks on, a caller converting an
        ' Integer above 32767 gets an OverflowException before this method runs.
        Try
            ' FillArr is a .NET rectangular array, laid out row-major in one block. The library
            ' sees it as a flat buffer whose first index varies slowest, so the order of its
            ' dimensions must match what the native side expects.
            Return ROOREC_check_omr_field_fill(NumRows, NumCols, Left, Top, Right, Bottom, ExtraArr, FillArr)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <inheritdoc cref="ROOREC_check_image_field"/>
    Public Function CCheckImage(ByVal Left As Short, ByVal Top As Short, ByVal Right As Short, ByVal Bottom As Short, ByRef FillValue As Integer) As Short
        ' The area is given as four edges with no OMR grid, and the result comes back through
        ' FillValue rather than the return value.
        Try
            ' FillValue is passed as a pointer to a 32-bit integer. The caller's variable holds
            ' whatever the library wrote once this returns.
            Return ROOREC_check_image_field(Left, Top, Right, Bottom, FillValue)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' <inheritdoc cref="ROOREC_align_omr_field"/>
    ''' </summary>
    ''' <param name="XOffset">75 = 7.5</param>
    ''' <param name="YOffset">75 = 7.5</param>
    ''' <remarks> 75 = 7.50 degrees is a skew angle of 7.5 degrees, or 141 pixels off over the length of the form!</remarks>
    Public Function CAlignOMRField(ByVal NumRows As Short, ByVal NumCols As Short, ByVal Left As Short, ByVal Top As Short, _
                                   ByVal Right As Short, ByVal Bottom As Short, ByVal Expansion As Short, _
                                   ByRef XOffset As Short, ByRef YOffset As Short, ByRef MarkArr(,) As Utilities.rooReadMark, ByRef ExtraArr() As Short) As Short
        ' XOffset and YOffset are read and written in place in tenths of a degree. For example, a
        ' returned 75 means 7.5 degrees, and 12 means 1.2 degrees.
        Try
            ' MarkArr and ExtraArr must both be allocated before the call. Neither array can be
            ' resized by the library, only filled.
            Return ROOREC_align_omr_field(NumRows, NumCols, Left, Top, Right, Bottom, Expansion, XOffset, YOffset, MarkArr, ExtraArr)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <inheritdoc cref="ROOREC_get_mark_areas"/>
    Public Function CGetMarksAreas(ByVal NumRows As Short, ByVal NumCols As Short, ByVal Left As Short, ByVal Top As Short, ByVal Right As Short, ByVal Bottom As Short, ByVal AverageWidth As Short, ByVal AverageHeight As Short, ByRef MarkArr(,) As Utilities.rooReadMark) As Short
        ' AverageWidth and AverageHeight are passed by value and never updated. Results come back
        ' only through MarkArr.
        Try
            ' MarkArr is sized per the declaration as (NumRows, 2 * NumCols). For example, 10 rows
            ' of 5 columns need a (10, 10) array before the call.
            Return ROOREC_get_mark_areas(NumRows, NumCols, Left, Top, Right, Bottom, AverageWidth, AverageHeight, MarkArr)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <inheritdoc cref="ROOREC_find_classic"/>
    Public Function CFindClassic(ByRef NumColumns As Short, ByRef PageTimingArr() As Page.rooReadArea, ByRef iNumTimingMarks As Short) As Short
        ' NumColumns is ByRef in this signature, but it is passed to the library by value, so this
        ' call never changes the caller's variable. Only iNumTimingMarks and the contents of
        ' PageTimingArr come back.
        Try
            ' PageTimingArr needs room for the span the declaration gives, 0 to 2 * NumColumns.
            ' For example, 4 columns need at least 9 slots in that dimension.
            Return ROOREC_find_classic(NumColumns, PageTimingArr, iNumTimingMarks)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <inheritdoc cref="ROOREC_read_classic"/>
    Public Function CReadClassic( _
        ByVal NumColumns As Short, ByVal ColumnWidth As Single, _
        ByRef PageArr() As Short, ByRef PageTimingArr() As Page.rooReadArea, ByRef iNumTimingMarks As Short, _
        ByVal StartRow As Short, ByVal StartCol As Short, _
        ByRef EndRow As Short, ByRef EndCol As Short) As Short
        ' ColumnWidth is sent as a 4-byte Single and applies to every column on the page.
        Try
            ' StartRow and StartCol are 1-based. A StartCol of 1 begins at the left edge of the
            ' page, and a larger value skips the first StartCol - 1 columns. PageArr,
            ' PageTimingArr, iNumTimingMarks, EndRow and EndCol are the outputs, so both arrays
            ' must be allocated beforehand.
            Return ROOREC_read_classic( _
               NumColumns, ColumnWidth, PageArr, PageTimingArr, iNumTimingMarks, _
               StartRow, StartCol, EndRow, EndCol)
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

End Module
