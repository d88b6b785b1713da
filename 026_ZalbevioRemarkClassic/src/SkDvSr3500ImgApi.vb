' Declares the SkDvSrSeries.dll calls for the image side of the device. They read and write image
' settings in a basic and an extended structure, scan a form and read its size, save image data to
' a file through SkDv_SaveImageData or its Thread variant, and get or set the image read sheet
' length. SkDv_IsThreadRunning takes the same handle as SkDv_SaveImageDataThread. The Req-prefixed
' conf calls take only the handle and return just an Integer.
Option Strict Off
Option Explicit On

Module SkDvSr3500ImgApi
	Friend Declare Function SkDv_GetImageConf Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pDvImageConf As SkDvSrSeriesPrm.SK_DV_IMAGE_CONF) As Integer

	Friend Declare Function SkDv_GetImageConfEx Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pDvImageConfEx As SkDvSrSeriesPrm.SK_DV_IMAGE_CONF_EX) As Integer

	''' <summary>
	''' The Set calls pass their structures ByRef, as the Get calls do, so the DLL receives an
	''' address rather than values copied onto the stack.
	''' </summary>
	Friend Declare Function SkDv_SetImageConf Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pDvImageConf As SkDvSrSeriesPrm.SK_DV_IMAGE_CONF) As Integer

	Friend Declare Function SkDv_SetImageConfEx Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pDvImageConfEx As SkDvSrSeriesPrm.SK_DV_IMAGE_CONF_EX) As Integer

	'---------------------------------------------------------------

	' バックＯＭＲ－ＩＭＧ−API ／ フォームサイズ取得関連

	'---------------------------------------------------------------
	Friend Declare Function SkDv_ReqScanForm Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_GetFormSize Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pSizeForm As SkDvSrSeriesPrm.SIZE) As Integer

	'---------------------------------------------------------------

	' バックＯＭＲ−ＩＭＧ−API ／ イメージデータ取得関連

	'---------------------------------------------------------------
	Friend Declare Function SkDv_SaveImageData Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pImageDataConf As SkDvSrSeriesPrm.SK_DV_IMAGE_DATA_CONF, ByRef pImageFileConf As SkDvSrSeriesPrm.SK_DV_IMAGE_FILE_CONF, ByVal strFilename As String) As Integer

	''' <summary>
	''' fnSaveImageCallback is typed as Integer, not as the FN_SK_DV_SAVEIMAGE_CALLBACK delegate, so
	''' whatever Integer the caller supplies reaches the DLL unchanged, as does lpParameter.
	''' </summary>
	Friend Declare Function SkDv_SaveImageDataThread Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pImageDataConf As SkDvSrSeriesPrm.SK_DV_IMAGE_DATA_CONF, ByRef pImageFileConf As SkDvSrSeriesPrm.SK_DV_IMAGE_FILE_CONF, ByVal strFilename As String, ByVal fnSaveImageCallback As Integer, ByVal lpParameter As Integer) As Integer

	Friend Declare Function SkDv_IsThreadRunning Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	''' <summary>
	''' The handler receives both configuration structures by reference and the file name as a
	''' String, and it returns an Integer to its native caller.
	''' </summary>
	Friend Delegate Function FN_SK_DV_SAVEIMAGE_CALLBACK(ByRef pImageDataConf As SkDvSrSeriesPrm.SK_DV_IMAGE_DATA_CONF, ByRef pImageFileConf As SkDvSrSeriesPrm.SK_DV_IMAGE_FILE_CONF, ByVal strFilename As String, ByVal lpParameter As Integer) As Integer

	'*** v2.00. BackOMR-IMGインターフェイス ADD start - 2013/12/18 ***
	Friend Declare Function SkDv_ReqGetImageConf Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_ReqSetImageConf Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer
	'*** v2.00. BackOMR-IMGインターフェイス ADD end - 2013/12/18 ***

	'*** v2.11.2800.2 ADD start - 2015/08/25 ***
	Friend Declare Function SkDv_ReqGetImgReadSheetLength Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pImgReadSheetLen As Integer) As Integer

	''' <summary>
	''' The length is passed ByVal here, while the getter just above returns it through a ByRef
	''' Integer.
	''' </summary>
	Friend Declare Function SkDv_ReqSetImgReadSheetLength Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal ImgReadSheetLen As Integer) As Integer
	'*** v2.11.2800.2 ADD end - 2015/08/25 ***

End Module
