' Declares the SkDvSrSeries.dll entry points for continuous feeding: starting and cancelling a
' run, querying its state, and reading each sheet's marks, barcodes, JPEG image and result while
' the run goes on. Every call here takes the Integer device handle as its first argument and
' returns an Integer. Outputs come back through ByRef arguments, and the structures come from
' SkDvSr11000Prm and SkDvSrSeriesPrm. The print-eject handler type FN_SK_DV_CONTFEED_CALLBACK is
' handed either to a polling call or to a registration call.
Option Strict Off
Option Explicit On

Module SkDvSr11000Api
	'---------------------------------------------------------------
	'2012/12/01 ADD
	'---------------------------------------------------------------
	Friend Declare Function SkDv_ReqSetPrintFixString Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal strString As String) As Integer

	''' <summary>
	''' pPrnOpt is ByRef, so the DLL receives the address of the caller's SK_CONT_FEED_PRN_OPT
	''' rather than a copy of its two Integers.
	''' </summary>
	Friend Declare Function SkDv_ReqSetContFeedPrint Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pPrnOpt As SkDvSr11000Prm.SK_CONT_FEED_PRN_OPT) As Integer

	Friend Declare Function SkDv_ReqSetPanelUserEnable Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal blEnable As Integer) As Integer

	Friend Declare Function SkDv_ReqGetPanelUserSwitch Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pdwSwitch As Integer, ByRef pdwSwitchLatch As Integer) As Integer

	''' <summary>
	''' The native side passes SK_DV_REQ_PRINT_EJECT by reference, so fields changed inside the
	''' handler can flow back to it. If the DLL keeps the function pointer after the call that
	''' received it, the delegate instance must stay referenced from managed code; otherwise the
	''' garbage collector may free it and a later callback fails.
	''' </summary>
	Friend Delegate Sub FN_SK_DV_CONTFEED_CALLBACK(ByVal iSheetNumber As Integer, ByRef pPrintEject As SkDvSr11000Prm.SK_DV_REQ_PRINT_EJECT, ByVal lpParameter As Integer)

	Friend Declare Function SkDv_PollingPrintEject Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal fnContFeedCallBack As FN_SK_DV_CONTFEED_CALLBACK, ByRef lpParameter As Integer) As Integer

	Friend Declare Function SkDv_RegistPrintEjectCallback Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal fnContFeedCallBack As FN_SK_DV_CONTFEED_CALLBACK, ByRef lpParameter As Integer) As Integer

	''' <summary>
	''' The _Now variants take the same arguments as SkDv_GetContDataMarks and the barcode calls
	''' further down. pMarks is a single ByRef Byte, so passing the first element of a Byte array
	''' gives the DLL that array's storage, and piBufSize is ByRef so a length can be written back.
	''' </summary>
	Friend Declare Function SkDv_GetContDataMarks_Now Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal iFace As Integer, ByRef pMarkResult As SkDvSrSeriesPrm.SK_DV_MARK_INFO, ByRef pMarks As Byte, ByRef piBufSize As Integer) As Integer

	Friend Declare Function SkDv_GetContDataBarcodesCount_Now Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef piReadCount As Integer) As Integer

	''' <summary>
	''' pcBcType and pszBarcode are likewise single-Byte references, and piDataLen carries a length
	''' both in and out.
	''' </summary>
	Friend Declare Function SkDv_GetContDataBarcodesData_Now Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal iIndex As Integer, ByRef pcBcType As Byte, ByRef pszBarcode As Byte, ByRef piDataLen As Integer) As Integer

	'---------------------------------------------------------------
	'G5 Add 20110509
	'---------------------------------------------------------------
	Friend Declare Function SkDv_ReqContFeedSheet Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal dwReqData As Integer, ByVal iErrReject As Integer) As Integer

	''' <summary>
	''' This call and the three after it take only the handle and report through their Integer
	''' return alone.
	''' </summary>
	Friend Declare Function SkDv_ReqContFeed_Cancel Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_IsContFeedRunning Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_IsContFeedDataFinished Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_ExistDoneData Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	'---------------------------------------------------------------
	' ＯＭＲ−API ／ 連続処理関連 （DvSr11000）
	'---------------------------------------------------------------
	Friend Declare Function SkDv_GetContFeedCount Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pContFeedCount As SkDvSr11000Prm.SK_CONT_FEED_COUNT) As Integer

	Friend Declare Function SkDv_PrepareContData Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_GetContDataNumber Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_GetContDataMarks Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal iFace As Integer, ByRef pMarkResult As SkDvSrSeriesPrm.SK_DV_MARK_INFO, ByRef pMarks As Byte, ByRef piBufSize As Integer) As Integer

	Friend Declare Function SkDv_GetContDataBarcodesCount Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef piReadCount As Integer) As Integer

	Friend Declare Function SkDv_GetContDataBarcodesData Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal iIndex As Integer, ByRef pcBcType As Byte, ByRef pszBarcode As Byte, ByRef piDataLen As Integer) As Integer

	''' <summary>
	''' A Declare without Ansi or Unicode marshals pszFilename as a null-terminated ANSI string.
	''' </summary>
	Friend Declare Function SkDv_SaveContJpegImage Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal iFace As Integer, ByVal pszFilename As String) As Integer

	Friend Declare Function SkDv_GetContDataSheetResult Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pSheetResult As SkDvSr11000Prm.SK_SHEET_RESULT) As Integer

	Friend Declare Function SkDv_GetContFeedResult Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pContFeedResult As SkDvSr11000Prm.SK_CONT_FEED_RESULT) As Integer

End Module
