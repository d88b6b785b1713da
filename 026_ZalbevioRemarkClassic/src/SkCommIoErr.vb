Option Strict Off
Option Explicit On

Module SkCommIoErr
	''' <summary>
	''' As an Integer this mask is negative (-65536), but And still works on the bit pattern:
	''' &amp;H20200004 And &amp;HFFFF0000 = &amp;H20200000, which equals SKIO_STS_MODULE.
	''' SKIO_STS_SUCCESS is zero and does not match it.
	''' </summary>
	Friend Const SKIO_STS_MODULE_MASK As Integer = &HFFFF0000 '   Common System ＢＡＳＥ関連エラー
	Friend Const SKIO_STS_MODULE As Integer = &H20200000 '   Common System ＢＡＳＥ関連エラー

	' Common System ＢＡＳＥ関連エラー
	Friend Const SKIO_STS_SUCCESS As Integer = &H0 '   正常終了
	Friend Const SKIO_STS_EXECUTE_ERR As Integer = &H20200001 '   実行エラー
	Friend Const SKIO_STS_NONE_DEVICE As Integer = &H20200002 '   デバイスが存在しない
	Friend Const SKIO_STS_HANDLE_ERR As Integer = &H20200003 '   ハンドルエラー
	Friend Const SKIO_STS_PARAM_ERR As Integer = &H20200004 '   パラメータエラー
	Friend Const SKIO_STS_MEM_ALLOC_ERR As Integer = &H20200005 '   メモリ獲得エラー
	Friend Const SKIO_STS_CREATE_EVENT_ERR As Integer = &H20200006 '   スレッド起動に使用するオブジェクト生成エラー
	''' <summary>
	''' The codes jump from &amp;H20200006 to &amp;H2020000E, and the timeout code after this one is
	''' &amp;H2020000F.
	''' </summary>
	Friend Const SKIO_STS_USED_DEVICE As Integer = &H2020000E

	' 2019/01/26 Add ↓
	Friend Const SKIO_STS_WAIT_TIMEOUT As Integer = &H20200000 + &HF '   スレッドで待ち時間を超えた
	' 2019/01/26 Add ↑

End Module
