''' <summary>
''' Holds the outcome of preprocessing one sheet: marks, barcodes, timing mark counts, elapsed time
''' and the reject, stop and print decisions.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Public Class SrPreprocessStatus
  ''' <summary>
  ''' Leaves every field at its default: arrays Nothing, flags False, counts 0 and PrintString
  ''' empty.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Each argument is stored in its backing field without validation. With many adjacent Boolean
  ''' parameters, a positional call can swap flags without a compile error. Note that retryBarcodes
  ''' comes right after barcodeArr here, which differs from the order of the field declarations
  ''' below.
  ''' </summary>
  Public Sub New(sheetNumber As Integer, frontMarkArr As Short(,), backMarkArr As Short(,), barcodeArr As String(), retryBarcodes As Boolean, hasFrontMarks As Boolean, hasBackMarks As Boolean,
                 barcodeCount As Integer, shouldReject As Boolean, shouldStop As Boolean, shouldPrint As Boolean, printString As String, frontTimingMarksCount As Integer,
                 backTimingMarksCount As Integer, elapsedMilliseconds As Double)
    _SheetNumber = sheetNumber
    ' Arrays are stored by reference, not copied. Later changes to the caller's arrays show
    ' through these properties.
    _FrontMarkArr = frontMarkArr
    _BackMarkArr = backMarkArr
    ' If this comes from SheetData.GetBarcodeArr, index 0 is Nothing and the barcodes start at
    ' index 1.
    _BarcodeArr = barcodeArr
    _RetryBarcodes = retryBarcodes
    _HasFrontMarks = hasFrontMarks
    _HasBackMarks = hasBackMarks
    ' The count is stored independently of barcodeArr, so the two are not checked against each
    ' other.
    _BarcodeCount = barcodeCount
    _ShouldReject = shouldReject
    _ShouldStop = shouldStop
    _ShouldPrint = shouldPrint
    ' A Nothing passed here replaces the String.Empty default, so PrintString can be Nothing after
    ' this constructor.
    _PrintString = printString
    _FrontTimingMarksCount = frontTimingMarksCount
    _BackTimingMarksCount = backTimingMarksCount
    ' Stored as a Double, so fractional milliseconds are kept.
    _ElapsedMilliseconds = elapsedMilliseconds
  End Sub

  ''' <summary>
  ''' The backing fields are only reached through the Friend properties below, so only code in the
  ''' same assembly can read or change them.
  ''' </summary>
  Private _SheetNumber As Integer
  Private _FrontMarkArr As Short(,)
  Private _BackMarkArr As Short(,)
  Private _BarcodeArr As String()
  Private _HasFrontMarks As Boolean
  Private _HasBackMarks As Boolean
  Private _BarcodeCount As Integer
  Private _RetryBarcodes As Boolean
  Private _ShouldReject As Boolean
  Private _ShouldStop As Boolean
  Private _ShouldPrint As Boolean
  ''' <summary>
  ''' This initializer runs before the body of either constructor, which is how the parameterless
  ''' constructor ends up with an empty PrintString.
  ''' </summary>
  Private _PrintString As String = String.Empty
  Private _FrontTimingMarksCount As Integer
  Private _BackTimingMarksCount As Integer
  Private _ElapsedMilliseconds As Double

  ''' <summary>
  ''' None of the properties has logic beyond get and set. A status can therefore be created empty
  ''' and filled in field by field, and any value can still be changed after construction.
  ''' </summary>
  Friend Property SheetNumber As Integer
    Get
      Return _SheetNumber
    End Get
    Set(value As Integer)
      _SheetNumber = value
    End Set
  End Property

  ''' <summary>
  ''' The getter returns the stored array itself, so writing into the returned array changes the
  ''' data this status holds.
  ''' </summary>
  Friend Property FrontMarkArr As Short(,)
    Get
      Return _FrontMarkArr
    End Get
    Set(value As Short(,))
      _FrontMarkArr = value
    End Set
  End Property

  Friend Property BackMarkArr As Short(,)
    Get
      Return _BackMarkArr
    End Get
    Set(value As Short(,))
      _BackMarkArr = value
    End Set
  End Property

  Friend Property BarcodeArr As String()
    Get
      Return _BarcodeArr
    End Get
    Set(value As String())
      _BarcodeArr = value
    End Set
  End Property

  ''' <summary>
  ''' HasFrontMarks is kept separately from FrontMarkArr, so the flag can be True while the array is
  ''' Nothing, or the reverse.
  ''' </summary>
  Friend Property HasFrontMarks As Boolean
    Get
      Return _HasFrontMarks
    End Get
    Set(value As Boolean)
      _HasFrontMarks = value
    End Set
  End Property

  Friend Property HasBackMarks As Boolean
    Get
      Return _HasBackMarks
    End Get
    Set(value As Boolean)
      _HasBackMarks = value
    End Set
  End Property

  Friend Property BarcodeCount As Integer
    Get
      Return _BarcodeCount
    End Get
    Set(value As Integer)
      _BarcodeCount = value
    End Set
  End Property

  Friend Property RetryBarcodes As Boolean
    Get
      Return _RetryBarcodes
    End Get
    Set(value As Boolean)
      _RetryBarcodes = value
    End Set
  End Property

  ''' <summary>
  ''' ShouldReject, ShouldStop and ShouldPrint are independent flags, and nothing here stops more
  ''' than one from being True at once.
  ''' </summary>
  Friend Property ShouldReject As Boolean
    Get
      Return _ShouldReject
    End Get
    Set(value As Boolean)
      _ShouldReject = value
    End Set
  End Property

  Friend Property ShouldStop As Boolean
    Get
      Return _ShouldStop
    End Get
    Set(value As Boolean)
      _ShouldStop = value
    End Set
  End Property

  Friend Property ShouldPrint As Boolean
    Get
      Return _ShouldPrint
    End Get
    Set(value As Boolean)
      _ShouldPrint = value
    End Set
  End Property

  ''' <summary>
  ''' The setter accepts Nothing as well as any string, so readers should not assume a non-empty
  ''' value.
  ''' </summary>
  Friend Property PrintString As String
    Get
      Return _PrintString
    End Get
    Set(value As String)
      _PrintString = value
    End Set
  End Property

  ''' <summary>
  ''' The front and back timing mark counts are plain integers and are not checked against the mark
  ''' arrays.
  ''' </summary>
  Friend Property FrontTimingMarksCount As Integer
    Get
      Return _FrontTimingMarksCount
    End Get
    Set(value As Integer)
      _FrontTimingMarksCount = value
    End Set
  End Property

  Friend Property BackTimingMarksCount As Integer
    Get
      Return _BackTimingMarksCount
    End Get
    Set(value As Integer)
      _BackTimingMarksCount = value
    End Set
  End Property

  Friend Property ElapsedMilliseconds As Double
    Get
      Return _ElapsedMilliseconds
    End Get
    Set(value As Double)
      _ElapsedMilliseconds = value
    End Set
  End Property
End Class
