#Region "Imports 参照"
Imports System.Runtime.InteropServices
#End Region

Module SkDvSrOptionApi

#Region "機能 : バーコード情報取得"
    ''' <summary>バーコード設定取得(メンバ指定)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterGetBcrConfCallback関数</c>」に指定するコールバック関数で結果を受信する。
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <param name="pBcrConf">[out]バーコード設定</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_GetBcrConf']" />
    ''' <seealso cref="SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF"/>
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_GetBcrConf", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_GetBcrConf(ByVal hSkDevice As Integer, _
                                    ByRef pBcrConf As SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF) As Integer
    End Function

    ''' <summary>バーコード設定取得(メンバ指定)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterGetBcrConfCallback関数</c>」に指定するコールバック関数で結果を受信する。
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <param name="pBcrConfEx">[out]バーコード設定</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_GetBcrConfEx']" />
    ''' <seealso cref="SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF_EX"/>
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_GetBcrConfEx", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_GetBcrConfEx(ByVal hSkDevice As Integer, _
                                      ByRef pBcrConfEx As SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF_EX) As Integer
    End Function

    ''' <summary>バーコード設定設定(メンバ指定)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterSetBcrConfCallback関数</c>」に指定するコールバック関数で結果を受信する。
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <param name="pBcrConf">[in]バーコード設定</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_SetBcrConf']" />
    ''' <seealso cref="SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF"/>
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_SetBcrConf", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_SetBcrConf(ByVal hSkDevice As Integer, _
                                    ByRef pBcrConf As SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF) As Integer
    End Function

    ''' <summary>バーコード設定設定(メンバ指定)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterSetBcrConfCallback関数</c>」に指定するコールバック関数で結果を受信する。
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <param name="pBcrConfEx">[in]バーコード設定</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_SetBcrConfEx']" />
    ''' <seealso cref="SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF_EX"/>
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_SetBcrConfEx", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_SetBcrConfEx(ByVal hSkDevice As Integer, _
                                      ByRef pBcrConfEx As SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF_EX) As Integer
    End Function

    ''' <summary>バーコード設定取得(リクエスト)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterGetBcrConfCallback関数</c>」に指定するコールバック関数で結果を受信する。
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_ReqGetBcrConf']" />
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_ReqGetBcrConf", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_ReqGetBcrConf(ByVal hSkDevice As Integer) As Integer
    End Function

    ''' <summary>バーコード設定設定(リクエスト)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterSetBcrConfCallback関数</c>」に指定するコールバック関数で結果を受信する。
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_ReqSetBcrConf']" />
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_ReqSetBcrConf", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_ReqSetBcrConf(ByVal hSkDevice As Integer) As Integer
    End Function

    ''' <summary>バーコードデータ数取得</summary>
    ''' <remarks>
    ''' API同期関数。
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <param name="piReadCount">[out]最大20データ</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_ReqGetBcrDataCount']" />
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_ReqGetBcrDataCount", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_ReqGetBcrDataCount(ByVal hSkDevice As Integer, _
                                            ByRef piReadCount As Integer) As Integer
    End Function


    ''' <summary>バーコードデータ取得</summary>
    ''' <remarks>
    ''' API同期関数。
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <param name="iIndex">[in]取得インデックス 1-20</param>
    ''' <param name="char_Renamed">[out]バーコードを読み込んだ面</param>
    ''' <param name="pszBarcode">[out]バーコードデータ(結果文字列)</param>
    ''' <param name="piDataLen">[in,out]bufferSize:バーコードデータ最大長, outDataLen:設定したバーコードデータ長</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_ReqGetBcrData']" />
    ''' <seealso cref="SkDvSrSeriesPrm.SK_BCR_CHAR_SIDE"/>
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_ReqGetBcrData", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_ReqGetBcrData(ByVal hSkDevice As Integer, _
                                        ByVal iIndex As Integer, _
                                        ByRef char_Renamed As Byte, _
                                        ByRef pszBarcode As Byte, _
                                        ByRef piDataLen As Integer) As Integer
    End Function
#End Region

#Region "機能 : プリンタ設定、プリント"

    ''' <summary>プリンタ設定取得(メンバ指定)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterGetPrinterConfCallback関数</c>」に指定するコールバック関数で結果を受信する。<br/>
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <param name="pPrnConf">[out]プリンタ設定</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_GetPrinterConf']" />
    ''' <seealso cref="SkDvSrSeriesPrm.SK_DV_OPT_PRN_CONF"/>
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_GetPrinterConf", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_GetPrinterConf(ByVal hSkDevice As Integer, _
                                        ByRef pPrnConf As SkDvSrSeriesPrm.SK_DV_OPT_PRN_CONF) As Integer
    End Function

    ''' <summary>プリンタ設定設定(メンバ指定)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterGetPrinterConfCallback関数</c>」に指定するコールバック関数で結果を受信する。<br/>
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <param name="pPrnConf">[in]プリンタ設定</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_SetPrinterConf']" />
    ''' <seealso cref="SkDvSrSeriesPrm.SK_DV_OPT_PRN_CONF"/>
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_SetPrinterConf", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_SetPrinterConf(ByVal hSkDevice As Integer, _
                                        ByRef pPrnConf As SkDvSrSeriesPrm.SK_DV_OPT_PRN_CONF) As Integer
    End Function

    ''' <summary>文字列印字(リクエスト)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' <see cref="SkDvSrSeriesCbAps.SK_GetPrintStatusCallback">ステイタスコールバック関数</see>
    ''' にて状態を通知する。<br/>
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <param name="pString">[in]印字文字列</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_ReqPrintString']" />
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_ReqPrintString", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_ReqPrintString(ByVal hSkDevice As Integer, _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pString As String) As Integer
    End Function

    ''' <summary>プリンタ設定取得(リクエスト)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterGetPrinterConfCallback関数</c>」に指定するコールバック関数で結果を受信する。<br/>
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_ReqGetPrinterConf']" />
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_ReqGetPrinterConf", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_ReqGetPrinterConf(ByVal hSkDevice As Integer) As Integer
    End Function

    ''' <summary>プリンタ設定設定(リクエスト)</summary>
    ''' <remarks>
    ''' API非同期関数。
    ''' 「<c>SkDv_RegisterGetPrinterConfCallback関数</c>」に指定するコールバック関数で結果を受信する。<br/>
    ''' </remarks>
    ''' <param name="hSkDevice">[in]ハンドル</param>
    ''' <returns><see cref="SkDvSrSeriesErr">共通戻り値リスト</see></returns>
    ''' <include file="ManualInclude_jp.xml" path="Declare[@name='SkDv_ReqSetPrinterConf']" />
    <DllImport("SkDvSrSeries.dll", EntryPoint:="SkDv_ReqSetPrinterConf", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Friend Function SkDv_ReqSetPrinterConf(ByVal hSkDevice As Integer) As Integer
    End Function

#End Region

End Module
