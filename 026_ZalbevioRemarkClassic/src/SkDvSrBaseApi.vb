' Declares the core SkDvSrSeries.dll calls. These read module information before any device is
' opened, open a device to obtain an Integer handle, and close it again. Once the device is open,
' they issue per-handle requests for initialisation, info, mode, mark settings, status, sensor,
' buzzer, sheet feeding, hopper movement, form ejection, error clearing and mark reading. The
' handle written by SkDv_OpenSingle or SkDv_OpenWithOmrapi is the first argument of every other
' call here except SkDv_GetModuleInfo.
Option Strict Off
Option Explicit On

Module SkDvSrBaseApi
	'---------------------------------------------------------------
	'2012/09/12 Add
	'---------------------------------------------------------------

	' ＯＭＲ−API ／ 共通ファンクション

	'---------------------------------------------------------------

	' デバイス情報取得必須(このＡＰＩはデバイスを開く前の構成やバージョンなどを取得しています)
	Friend Declare Function SkDv_GetModuleInfo Lib "SkDvSrSeries.dll" (ByRef pModuleInfo As SkDvSrSeriesPrm.SK_DV_MODULE_INFO) As Integer

	''' <summary>
	''' phSkDevice is ByRef, so the DLL writes the new handle into the caller's Integer variable.
	''' </summary>
	Friend Declare Function SkDv_OpenSingle Lib "SkDvSrSeries.dll" (ByRef phSkDevice As Integer) As Integer

	Friend Declare Function SkDv_OpenWithOmrapi Lib "SkDvSrSeries.dll" (ByRef phSkDevice As Integer) As Integer

	Friend Declare Function SkDv_Close Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	'---------------------------------------------------------------

	' ＯＭＲ−API ／ デバイスアプリケーションインターフェース（DvSr11000固有機能）

	'---------------------------------------------------------------
	Friend Declare Function SkDv_ReqInit Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_GetInfo Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pDvInfo As SkDvSrSeriesPrm.SK_DV_DEVICE_INFO) As Integer

	Friend Declare Function SkDv_GetMode Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pDvMode As SkDvSrSeriesPrm.SK_DV_DEVICE_MODE) As Integer

	Friend Declare Function SkDv_SetMode Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pDvMode As SkDvSrSeriesPrm.SK_DV_DEVICE_MODE) As Integer

	Friend Declare Function SkDv_GetMarkConf Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pDvMarkConf As SkDvSrSeriesPrm.SK_DV_MARK_CONF) As Integer

	Friend Declare Function SkDv_SetMarkConf Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pDvMarkConf As SkDvSrSeriesPrm.SK_DV_MARK_CONF) As Integer

	Friend Declare Function SkDv_ReqGetStatus Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef pStatusChar As SkDvSrSeriesPrm.SK_DV_DEVICE_STATUS_CHAR) As Integer

	''' <summary>
	''' iSensor is ByRef, so the DLL writes its value into the caller's variable instead of
	''' returning it.
	''' </summary>
	Friend Declare Function SkDv_ReqGetSensor Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByRef iSensor As Integer) As Integer

	Friend Declare Function SkDv_ReqBuzzer Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_ReqFeedMarkSheet Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_ReqMoveHopper Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal iUpDown As Integer) As Integer

	Friend Declare Function SkDv_ReqEjectForm Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal iDirection As Integer) As Integer

	Friend Declare Function SkDv_ReqClearError Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	''' <summary>
	''' This uses the same buffer pattern as the continuous-feed mark calls: pMarks refers to one
	''' Byte, so passing a Byte array's first element gives the DLL that array's storage, and
	''' piBufSize can be updated in place.
	''' </summary>
	Friend Declare Function SkDv_ReqGetMarks Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer, ByVal iFace As Integer, ByRef pMarkInfo As SkDvSrSeriesPrm.SK_DV_MARK_INFO, ByRef pMarks As Byte, ByRef piBufSize As Integer) As Integer

	''' <summary>
	''' The Req variants from here on take only the handle and return only an Integer. Unlike
	''' SkDv_GetInfo, SkDv_GetMode and SkDv_GetMarkConf, they hand no structure back through their
	''' arguments.
	''' </summary>
	Friend Declare Function SkDv_ReqGetInfo Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_ReqGetMode Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_ReqSetMode Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_ReqGetMarkConf Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

	Friend Declare Function SkDv_ReqSetMarkConf Lib "SkDvSrSeries.dll" (ByVal hSkDevice As Integer) As Integer

End Module
