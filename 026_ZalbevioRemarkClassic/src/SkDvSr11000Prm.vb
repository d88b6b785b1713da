' Defines the constants and structures exchanged with the continuous-feed calls of
' SkDvSrSeries.dll: request flag bits, stacker and internal result codes, and the records filled
' by SkDv_GetContFeedCount, SkDv_GetContDataSheetResult and SkDv_GetContFeedResult, given to
' SkDv_ReqSetContFeedPrint, or handed to the print-eject callback. VB structures default to
' sequential layout, so field order here is the native memory order; fields must not be reordered
' or resized. Array fields are Nothing in a new instance and need to be allocated with exactly
' their SizeConst length before the structure is passed to native code.
Option Strict Off
Option Explicit On

Module SkDvSr11000Prm
	'---------------------------------------------------------------

	' リクエストコード

	'---------------------------------------------------------------
	Friend Const SKDV_CONT_FEED_REQ_NORMAL As Integer = &H0 '   連続投入要求：通常走査

	''' <summary>
	''' &amp;H6000 is &amp;H4000 Or &amp;H2000, so it contains the SHEET_12INCHES_BELOW bit. Testing
	''' (value And &amp;H2000) is true for both forms, and only a comparison against &amp;H6000
	''' tells them apart.
	''' </summary>
	Friend Const SKDV_CONT_FEED_REQ_SHEET_12INCHES_OVER As Integer = &H6000 '   同上：用紙長１２インチ超フォーム（G3のバージョンアップ）

	Friend Const SKDV_CONT_FEED_REQ_SHEET_12INCHES_BELOW As Integer = &H2000 '   同上：用紙長１２インチ以下フォーム（G2互換の走査方式）

	''' <summary>
	''' PE_CMD and the three LATE_* values are distinct single bits below &amp;H2000, so they
	''' combine with a form-length value without overlap. For example, &amp;H2000 Or &amp;H800 Or
	''' &amp;H200 gives &amp;H2A00.
	''' </summary>
	Friend Const SKDV_CONT_FEED_REQ_PE_CMD As Integer = &H800 '   連続投入要求：フォームイジェクト要求あり

	Friend Const SKDV_CONT_FEED_REQ_LATE_STOP As Integer = &H400 '   連続投入要求：ストップイジェクトが遅れる要求 (Ver6以降)

	Friend Const SKDV_CONT_FEED_REQ_LATE_PRINT As Integer = &H200 '   連続投入要求：プリントイジェクトが遅れる要求 (Ver6以降)

	Friend Const SKDV_CONT_FEED_REQ_LATE_REJECT As Integer = &H100 '   連続投入要求：リジェクトイジェクトが遅れる要求 (Ver6以降)

	'---------------------------------------------------------------

	' マーク結果

	'---------------------------------------------------------------
	Friend Const SKDV_RESULT_STK_NONE As Integer = 0

	Friend Const SKDV_RESULT_STK_MAIN As Integer = 1 ' メインスタッカ

	Friend Const SKDV_RESULT_STK_SELECTION As Integer = 2 ' セレクションスタッカ

	''' <summary>
	''' STK_CNT is a count rather than a stacker code; it equals the number of codes from STK_NONE
	''' (0) to STK_SELECTION (2).
	''' </summary>
	Friend Const SKDV_RESULT_STK_CNT As Integer = 3 ' （スタッカ数）

	'---------------------------------------------------------------

	' コンテニューフィード内部結果

	'---------------------------------------------------------------
	Friend Const SKDV_CFR_NORMAL As Integer = 0

	Friend Const SKDV_CFR_ERROR As Integer = 1

	Friend Const SKDV_CFR_WINDOW_NG As Integer = 2

	Friend Const SKDV_CFR_CANCEL As Integer = 3

	'---------------------------------------------------------------

	' コンテニューフィード中の枚数 (SkDv_GetContFeedCount())

	'---------------------------------------------------------------
	Friend Structure SK_CONT_FEED_COUNT

		Dim iFeed As Integer

		Dim iNormal As Integer

		Dim iPrint As Integer

		''' <summary>
		''' The array holds three Integers, the same as SKDV_RESULT_STK_CNT, so each stacker code 0
		''' to 2 above is an in-range index.
		''' </summary>
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=3)> Dim iEject() As Integer

		Dim iUntreated As Integer
	End Structure
	Friend Structure SK_DV_REQ_PRINT_EJECT
		Dim iStop As Integer
		Dim iPrint As Integer
		Dim iReject As Integer
		''' <summary>
		''' With the default ANSI character set, each Char is one byte natively, so this field takes
		''' 42 bytes after the three Integers.
		''' </summary>
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=42)> Dim szString() As Char
	End Structure


	'---------------------------------------------------------------

	' コンテニューフィード プリントイジェクトチェックNGウィンドウ情報

	'---------------------------------------------------------------
	Public Structure SK_CONT_FEED_NGWINDOW
		Dim iCount As Integer '《O》 総数

		Dim iIndex As Integer '《O》 コンテニューフィード中のフォームインデックス

		Dim iPartIndex As Integer '《O》 分割連続走査した場合のインデックス (1-based)

		Dim iReason As Integer '《O》 条件を満たさない原因

	End Structure


	'---------------------------------------------------------------

	' シートリザルト情報

	'---------------------------------------------------------------
	Friend Structure SK_SHEET_RESULT
		Dim DvStatus As Integer

		Dim iSheetCount As Integer

		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=2)> Dim iTmCount() As Integer

		Dim iBarcodeCount As Integer

		Dim iId As Integer ' 《O》 ユーザID (0-999)

		Dim iPrinted As Integer ' 《O》 印字済みフラグ  (SK_DV_PRINTED_*)

		Dim iStackedId As Integer ' 《O》 スタッカID  (SK_DV_STACKED_ID_*)

		Dim dwResult As Integer ' 《O》 DvSr11000の連続走査の結果  (SKDV_CFR_?)

		Dim iFinish As Integer ' 《O》 連続走査の終了原因  (SKDV_CONT_FEED_FINISH_*)

		Dim iIdResult As Integer ' 《O》 ＩＤの状態 (SK_DV_ID_STATUS_*)

		''' <summary>
		''' The nested structure is stored inline, so its four Integers follow iIdResult directly in
		''' the native layout.
		''' </summary>
		Dim NgWindow As SK_CONT_FEED_NGWINDOW ' 《○》 プリントイジェクトチェック要求の条件を満たさない場合、その種類を返す

	End Structure


	'---------------------------------------------------------------

	' コンテニューフィード 残結果数

	'---------------------------------------------------------------
	Friend Structure SK_CONT_FEED_RESULT_REMAIN
		Dim iRead As Integer ' 《O》 スキャン中の結果数

		Dim iPrint As Integer ' 《O》 印字中の結果数

		Dim iEject As Integer ' 《O》 イジェクト中の結果数
	End Structure


	'---------------------------------------------------------------

	' コンテニューフィード中のデータの結果

	'---------------------------------------------------------------
	Friend Structure SK_CONT_FEED_RESULT
		Dim DvStatus As Integer ' 《O》 連続フィードの実行ステータス (SK_DV_STATUS_BIT_*)

		Dim iResult As Integer ' 《O》 処理結果のマスク (SKDV_RESULT_*)

		Dim Remain As SK_CONT_FEED_RESULT_REMAIN ' 《IO》 残結果数
	End Structure
	'---------------------------------------------------------------

	' バーコードリード結果情報

	'---------------------------------------------------------------
	Friend Structure SK_DV_BARCODE_RESULT
		Dim iResult As Integer ' バーコードリザルト　(SK_DV_BLANK or  SK_DVBC_RESULT_*)

		Dim iCount As Integer ' バーコード数
	End Structure


	'---------------------------------------------------------------

	' コンテニューフィード オプション

	'---------------------------------------------------------------
	Friend Structure SK_CONT_FEED_PRN_OPT
		Dim iDigits As Integer ' 0 "No padding" , <> 0 "Number of digits"

		Dim iStartNumber As Integer ' Start number
	End Structure

End Module
