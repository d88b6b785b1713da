''' <summary>
''' Holds the results read from one scanned sheet: mark grids and barcode strings for the front and,
''' on duplex sheets, the back, plus timing-mark counts, elapsed time, image file names and status
''' flags. Callers fill the properties as each side's data arrives. IsReadyForPreprocessing turns
''' true once the required mark arrays are set and preprocessing has not finished.
''' IsReadyForProcessing turns true only after IsPreprocessComplete is set and, when imaging is on,
''' the required image file names are filled. GetBarcodeArr merges front then back barcodes into one
''' 1-based array sized by the barcode count.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Public Class SheetData
  ' Sheet data 
  Private _Duplex As Boolean
  Private _ImagingEnabled As Boolean
  Private _SheetNumber As Integer
  ''' <summary>
  ''' Stays Nothing until a caller assigns it; IsReadyForPreprocessing reads Nothing as front data
  ''' not yet received.
  ''' </summary>
  Private _FrontMarkArr As Short(,) = Nothing
  ''' <summary>
  ''' Checked for readiness only when the sheet is duplex.
  ''' </summary>
  Private _BackMarkArr As Short(,) = Nothing
  Private _FrontBarcodeArr As String() = Nothing
  Private _BackBarcodeArr As String() = Nothing
  ''' <summary>
  ''' Sets the upper index of the array GetBarcodeArr builds; barcodes beyond this count are
  ''' dropped.
  ''' </summary>
  Private _BarcodeCount As Integer 'number of barcodes
  Private _FrontTimingMarksCount As Integer
  Private _BackTimingMarksCount As Integer
  Private _ElapsedMilliseconds As Double
  ''' <summary>
  ''' The empty default counts as no image yet, and IsReadyForProcessing also treats whitespace-only
  ''' names as missing.
  ''' </summary>
  Private _FrontImageFileName As String = String.Empty
  Private _BackImageFileName As String = String.Empty
  ''' <summary>
  ''' Gates both readiness checks in opposite ways, so a sheet is never reported ready for both
  ''' stages at once.
  ''' </summary>
  Private _IsPreprocessComplete As Boolean
  Private _WasRejected As Boolean

  ''' <summary>
  ''' Only these four values are set here; the arrays stay Nothing and the flags False until
  ''' assigned.
  ''' </summary>
  Public Sub New(SheetNumber As Integer, IsDuplex As Boolean, ImagingEnabled As Boolean, NumBarcodes As Integer)
    Me._Duplex = IsDuplex
    Me._SheetNumber = SheetNumber
    Me._BarcodeCount = NumBarcodes
    Me._ImagingEnabled = ImagingEnabled
  End Sub

  Friend Property SheetNumber() As Integer
    Get
      Return Me._SheetNumber
    End Get
    Set(ByVal Value As Integer)
      Me._SheetNumber = Value
    End Set
  End Property

  Friend Property FrontMarkArr() As Short(,)
    Get
      Return Me._FrontMarkArr
    End Get
    Set(ByVal Value As Short(,))
      Me._FrontMarkArr = Value
    End Set
  End Property
  Friend Property BackMarkArr() As Short(,)
    Get
      Return Me._BackMarkArr
    End Get
    Set(ByVal Value As Short(,))
      Me._BackMarkArr = Value
    End Set
  End Property
  Friend Property FrontBarcodeArr As String()
    Get
      Return _FrontBarcodeArr
    End Get
    Set(value As String())
      _FrontBarcodeArr = value
    End Set
  End Property
  Friend Property BackBarcodeArr As String()
    Get
      Return _BackBarcodeArr
    End Get
    Set(value As String())
      _BackBarcodeArr = value
    End Set
  End Property

  Friend Property BarcodeCount() As Integer
    Get
      Return Me._BarcodeCount
    End Get
    Set(ByVal Value As Integer)
      Me._BarcodeCount = Value
    End Set
  End Property

  Friend Property FrontTimingMarksCount() As Integer
    Get
      Return Me._FrontTimingMarksCount
    End Get
    Set(ByVal Value As Integer)
      Me._FrontTimingMarksCount = Value
    End Set
  End Property

  Friend Property BackTimingMarksCount() As Integer
    Get
      Return Me._BackTimingMarksCount
    End Get
    Set(ByVal Value As Integer)
      Me._BackTimingMarksCount = Value
    End Set
  End Property

  Friend Property ElapsedMilliseconds() As Double
    Get
      Return Me._ElapsedMilliseconds
    End Get
    Set(ByVal Value As Double)
      Me._ElapsedMilliseconds = Value
    End Set
  End Property

  Friend Property FrontImageFileName() As String
    Get
      Return Me._FrontImageFileName
    End Get
    Set(ByVal Value As String)
      Me._FrontImageFileName = Value
    End Set
  End Property
  Friend Property BackImageFileName() As String
    Get
      Return Me._BackImageFileName
    End Get
    Set(ByVal Value As String)
      Me._BackImageFileName = Value
    End Set
  End Property

  Friend Property IsPreprocessComplete() As Boolean
    Get
      Return Me._IsPreprocessComplete
    End Get
    Set(ByVal value As Boolean)
      Me._IsPreprocessComplete = value
    End Set
  End Property

  Friend Property WasRejected() As Boolean
    Get
      Return Me._WasRejected
    End Get
    Set(ByVal value As Boolean)
      Me._WasRejected = value
    End Set
  End Property

  ''' <summary>
  ''' Returns True if this sheet is ready for Preprocessing
  ''' </summary>
  Friend Function IsReadyForPreprocessing() As Boolean
    ' Once preprocessing is complete, the sheet is no longer reported as ready for it.
    If (Me.IsPreprocessComplete) Then Return False

    Dim bValue As Boolean = (Me.FrontMarkArr IsNot Nothing)
    ' A simplex sheet needs only the front mark array.
    If Me._Duplex Then
      bValue = bValue AndAlso (Me.BackMarkArr IsNot Nothing)
    End If

    Return bValue
  End Function
  ''' <summary>
  ''' Returns True if this sheet is ready for Processing
  ''' </summary>
  Friend Function IsReadyForProcessing() As Boolean
    If (Not Me.IsPreprocessComplete) Then Return False

    ' With imaging off, finished preprocessing alone makes the sheet ready.
    If (Me._ImagingEnabled) Then
      If (String.IsNullOrWhiteSpace(Me.FrontImageFileName)) Then Return False
      If (Me._Duplex AndAlso (String.IsNullOrWhiteSpace(Me.BackImageFileName))) Then Return False
    End If

    Return True
  End Function

  Friend Function GetBarcodeArr() As String()

    ' copy the barcodes caught on the front
    'keep in mind that the first position the barcode array will always be nothing

    Dim BarcodeArr As String() = New String(_BarcodeCount) {}
    ' New String(_BarcodeCount) has indices 0 to _BarcodeCount, so filling starts at 1 and index 0
    ' stays Nothing. With a count of 3, front {"A","B"} and back {"C","D"}, the result is
    ' {Nothing,"A","B","C"}, and "D" is cut off by the bound check in the back loop.
    Dim iIndex As Integer = 1
    If Me.FrontBarcodeArr IsNot Nothing Then
      For Each sValue As String In Me.FrontBarcodeArr
        ' When the front alone fills every slot, the method returns here without reading the back
        ' array.
        If (iIndex > Me._BarcodeCount) Then Return BarcodeArr
        BarcodeArr(iIndex) = sValue
        iIndex += 1
      Next
    End If

    ' then the barcodes caught on the back
    If Me.BackBarcodeArr IsNot Nothing Then
      ' Back barcodes continue at the first index after the front ones.
      For Each sValue As String In Me.BackBarcodeArr
        If (iIndex > Me._BarcodeCount) Then Return BarcodeArr
        BarcodeArr(iIndex) = sValue
        iIndex += 1
      Next
    End If

    ' Return the complete array of barcodes caught so far
    Return BarcodeArr
  End Function

End Class
