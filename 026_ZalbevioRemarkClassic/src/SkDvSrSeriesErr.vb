''' <summary>
''' Integer status codes that the SkDvSrSeries functions return and that device event data carries,
''' laid out so the bits of a code show where it came from. The upper 16 bits name the source:
''' 0x2031 for codes the library raises itself, 0x2002 for states the device reports, and 0x2021 for
''' the I/O layer. A code ANDed with SKDV_STS_MODULE_MASK and compared to SKDV_STS_MODULE therefore
''' tells whether the library produced it. Below that prefix, library codes fall into ranges
''' (parameters, data, files, images, protocol, calibration), while device states pack four fields
''' that the masks in the state-flag region pull apart. Several names share one value, so a Select
''' Case on a returned code cannot tell them apart.
''' </summary>
Module SkDvSrSeriesErr

#Region "共通戻り値リスト"

#Region "--------- RETURNマクロ ---------"
    ''' <summary>mask : SK_STS_MODULE</summary>
    Friend Const SKDV_STS_MODULE_MASK As Integer = &HFFFF0000          '-65536

    ''' <summary>module : SkDvSrSeries </summary>
    Friend Const SKDV_STS_MODULE As Integer = &H20310000        '540082176


    '/* モジュール詳細　*/
    '/* 540082176～540147711 : SkDvSrSeries */
    '/*540082176～540082688:共通エラー*/
    '/*540082689～540086272:予約*/
    '/*540086273～540088319:共通エラー*/
    '/*540088320～540094463:予約*/
    '/*540094464～540098559:キャリブレーションエラー*/
    '/*540098560～540110847:予約*/
    '/*540110848～540142591:機器開放要求*/
    '/*540142592～540143616:予約*/
    '/*540143617～540145663:予約*/
    '/*540145664～539033599:予約*/
#End Region


#Region "レスポンスステータス(機器からの戻り値)"
    '--------- レスポンスステータス(機器からの戻り値) ---------
    Friend Const SKDV_STS_MODULE_IO As Integer = &H20210000        '539033600

    ''' <summary>No error(エラーなし)</summary>
    Friend Const SKDV_STS_DEVICE_ERR As Integer = &H20020000        '537001984

#End Region

#Region "共通リターン"
    '--------- 共通 ---------

    ''' <summary>正常終了</summary>
    Friend Const SKDV_STS_SUCCESS As Integer = 0

    ''' <summary>関数の実行失敗</summary>
    Friend Const SKDV_STS_EXECUTE_ERR As Integer = &H20310001                'SkDvSrSeries         540082177

    ''' <summary>イベント生成エラー</summary>
    Friend Const SKDV_STS_CREATE_EVENT_ERR As Integer = &H20310006           '540082182

    ''' <summary>スレッド生成エラー</summary>
    Friend Const SKDV_STS_CREATE_THREAD_ERR As Integer = &H20310007           '540082183

    ''' <summary>タイムアウト待ちエラー</summary>
    Friend Const SKDV_STS_WAIT_TIMEOUT As Integer = &H2031000F               '540082191

    ''' <summary>SkDeviceHandleが見つからない</summary>
    Friend Const SKDV_STS_HANDLE_ERR As Integer = &H20311001                 '540086273

    ''' <summary>メモリ確保に失敗</summary>
    Friend Const SKDV_STS_MEM_ALLOC_ERR As Integer = &H20311002              '540086274

    ''' <summary>サブライブラリのロードに失敗</summary>
    Friend Const SKDV_STS_LOAD_SUBLIB_ERR As Integer = &H20311003            '540086275

    ''' <summary>
    ''' Base of the parameter block. PARAM_ERR1 to PARAM_ERR9 below are this value plus 1 to 9 in
    ''' the low byte, and SKDV_STS_FUNCTION_ERR closes the block at 0x1F. So (code And
    ''' &amp;HFFFFFFF0) = &amp;H20311010 is true for every value from 0x20311010 to 0x2031101F.
    ''' </summary>
    Friend Const SKDV_STS_PARAM_ERR As Integer = &H20311010                  '540086288

    ''' <summary>[幅]引数不正</summary>
    Friend Const SKDV_STS_PARAM_ERR1 As Integer = &H20311011                 '540086289

    ''' <summary>[長さ]引数不正</summary>
    Friend Const SKDV_STS_PARAM_ERR2 As Integer = &H20311012                 '540086290

    ''' <summary>[解像度]引数不正</summary>
    Friend Const SKDV_STS_PARAM_ERR3 As Integer = &H20311013                 '540086291

    ''' <summary>[バッファ]引数不正</summary>
    Friend Const SKDV_STS_PARAM_ERR4 As Integer = &H20311014                 '540086292

    ''' <summary>[ハンドル]引数不正</summary>
    Friend Const SKDV_STS_PARAM_ERR5 As Integer = &H20311015                 '540086293

    ''' <summary>[機能パラメータ]引数不正</summary>
    Friend Const SKDV_STS_PARAM_ERR6 As Integer = &H20311016                 '540086294

    ''' <summary>[機能パラメータ]引数不正</summary>
    Friend Const SKDV_STS_PARAM_ERR7 As Integer = &H20311017                 '540086295

    ''' <summary>[NULL]コールバック関数に NULL が指定</summary>
    Friend Const SKDV_STS_PARAM_ERR8 As Integer = &H20311018                 '540086296

    ''' <summary>[ビットマップデータ]引数不正</summary>
    Friend Const SKDV_STS_PARAM_ERR9 As Integer = &H20311019                 '540086297

    ''' <summary>[コンフィグラメータ] SdDvSrConfigParam が記載誤り</summary>
    Friend Const SKDV_STS_FUNCTION_ERR As Integer = &H2031101F                 '540086303

    ''' <summary>
    ''' These scanner-specific names reuse the values of the numbered errors above. SCANNINGSIDE
    ''' equals PARAM_ERR1 (0x20311011) and SCAN_CTRL equals PARAM_ERR2 (0x20311012), so a returned
    ''' 0x20311011 matches both names.
    ''' </summary>
    Friend Const SKDV_STS_PARAM_ERR_SCANNINGSIDE As Integer = &H20311011     '540086289
    Friend Const SKDV_STS_PARAM_ERR_SCAN_CTRL As Integer = &H20311012        '540086290
    ''' <summary>
    ''' FORMLENGTH_MAX and FORMLENGTH_MIN take the values of PARAM_ERR4 and PARAM_ERR5 (0x14 and
    ''' 0x15). None of these specific names uses 0x13.
    ''' </summary>
    Friend Const SKDV_STS_PARAM_ERR_FORMLENGTH_MAX As Integer = &H20311014   '540086292
    Friend Const SKDV_STS_PARAM_ERR_FORMLENGTH_MIN As Integer = &H20311015   '540086293
    ''' <summary>
    ''' CIS_LIGHT and CIS_LIGHT_F are both 0x20311016, so an equality test for either one also
    ''' catches the other. CIS_LIGHT_B is the next value, 0x17, the same as PARAM_ERR7.
    ''' </summary>
    Friend Const SKDV_STS_PARAM_ERR_CIS_LIGHT As Integer = &H20311016        '540086294
    Friend Const SKDV_STS_PARAM_ERR_CIS_LIGHT_F As Integer = &H20311016      '540086294
    Friend Const SKDV_STS_PARAM_ERR_CIS_LIGHT_B As Integer = &H20311017      '540086295
    ''' <summary>
    ''' RESOLUTION is 0x20311018, a value it shares with PARAM_ERR8.
    ''' </summary>
    Friend Const SKDV_STS_PARAM_ERR_RESOLUTION As Integer = &H20311018       '540086296

    ''' <summary>
    ''' At 0x21 this code lies just above the parameter block (0x10 to 0x1F), so a range test on
    ''' that block does not include it.
    ''' </summary>
    Friend Const SKDV_STS_CIS_BASE_DATA_ERR As Integer = &H20311021          '540086305

    ''' <summary>Linux OS において ダイアログをキャンセルされた場合 </summary>
    Friend Const SKDV_STS_USER_CANCEL As Integer = &H2031F001                'SkDvMwLink仮            540143617

    ''' <summary>
    ''' Opens the 0x203111xx group. NO_DATA is at 0x1100, ROTATION_ERR at 0x1102, and
    ''' IMAGE_PROCESS_ERR takes the top of the group at 0x11FF.
    ''' </summary>
    Friend Const SKDV_STS_NO_DATA As Integer = &H20311100                    '540086528

    Friend Const SKDV_STS_ROTATION_ERR As Integer = &H20311102                 '540086530


    'Imageprocessing
    Friend Const SKDV_STS_IMAGE_PROCESS_ERR As Integer = &H203111FF          '540086783


    ''' <summary>
    ''' Base of the 0x203112xx file group. SAVE_ERR is this value plus 1, LOAD_ERR plus 0x11 and
    ''' FORMAT_ERR plus 0x31, so each file error differs from the base only in its low byte.
    ''' </summary>
    Friend Const SKDV_STS_FILE_ERR As Integer = &H20311200                   '540086784

    ''' <summary> ファイルファシリティの保存エラー</summary>
    Friend Const SKDV_STS_FILE_SAVE_ERR As Integer = &H20311201              '540086785

    ''' <summary>  ファイルファシリティの読み込み／保存時のエラー</summary>
    Friend Const SKDV_STS_FILE_LOAD_ERR As Integer = &H20311211              '540086801

    Friend Const SKDV_STS_FILE_FORMAT_ERR As Integer = &H20311231            '540086833

    ''' <summary>
    ''' Base of the 0x203113xx image group. The image-file errors that follow sit in 0x20311310 to
    ''' 0x2031131F, which is the decimal range 540087056 to 540087071 named in the comment above
    ''' them.
    ''' </summary>
    Friend Const SKDV_STS_DV_IMAGE_ERR As Integer = &H20311301               '540087041

    '/* 540087056～540087071 : 画像ァイルを取り扱うエラー */
    Friend Const SKDV_STS_NO_IMAGE As Integer = &H20311311              '540087057       画像ファイルは存在しないときのエラー
    Friend Const SKDV_STS_OVER_LENGTH_IMAGE As Integer = &H20311312 '540087058    画像ファイルの縦幅は最大値を超える時、この値になる
    ''' <summary>
    ''' NO_IMAGE through IMAGE_LENGTH_ERR form the unbroken run 0x20311311 to 0x20311315, with width
    ''' mismatch at 0x13 and height mismatch at 0x14 next to each other.
    ''' </summary>
    Friend Const SKDV_STS_DIFF_IMAGE_WIDTH As Integer = &H20311313      '540087059  画像の横幅と設定値が違う時
    Friend Const SKDV_STS_DIFF_IMAGE_HEIGHT As Integer = &H20311314 '540087060
    Friend Const SKDV_STS_IMAGE_LENGTH_ERR As Integer = &H20311315      '540087061

    ''' <summary>
    ''' Device negative acknowledgements occupy the 0x203121xx page. The specific causes run from
    ''' 0x20312101 to 0x20312105, and UNKNOWN sits at 0x2031210F, the top of that 16-value slot.
    ''' </summary>
    Friend Const SKDV_STS_RECVED_NAK_CMD As Integer = &H20312101             '540090625
    Friend Const SKDV_STS_RECVED_NAK_PRM As Integer = &H20312102             '540090626
    Friend Const SKDV_STS_RECVED_NAK_NON As Integer = &H20312103             '540090627
    Friend Const SKDV_STS_RECVED_NAK_OPE As Integer = &H20312104             '540090628
    Friend Const SKDV_STS_RECVED_NAK_DOING As Integer = &H20312105           '540090629
    Friend Const SKDV_STS_RECVED_NAK_UNKNOWN As Integer = &H2031210F         '540090639
    ''' <summary>
    ''' Timeouts use the 0x203122xx page: 0x2200 while waiting for the acknowledgement and 0x2201
    ''' while waiting for the response, so the two stages of one exchange give different codes.
    ''' </summary>
    Friend Const SKDV_STS_RECV_ACK_TIMEOUT As Integer = &H20312200           '540090880
    Friend Const SKDV_STS_RECV_RES_TIMEOUT As Integer = &H20312201           '540090881
    ''' <summary>
    ''' In the same page, 0x10 and 0x11 are the acknowledgement and response whose command differs
    ''' from the one sent.
    ''' </summary>
    Friend Const SKDV_STS_DIFF_ACK_CMD As Integer = &H20312210               '540090896
    Friend Const SKDV_STS_DIFF_RES_CMD As Integer = &H20312211               '540090897
    ''' <summary>
    ''' Response-shape codes follow at 0x20 to 0x23 of the 0x203122xx page: too short, too long, bad
    ''' format, and differing parameter.
    ''' </summary>
    Friend Const SKDV_STS_SHORT_RESPONSE_ERR As Integer = &H20312220         '540090912
    Friend Const SKDV_STS_LONG_RESPONSE_ERR As Integer = &H20312221          '540090913
    Friend Const SKDV_STS_RESPONSE_FORMAT_ERR As Integer = &H20312222        '540090914
    Friend Const SKDV_STS_DIFF_PRM As Integer = &H20312223                   '540090915

    ''' <summary>キャリブレーションのバックグラウンドデータでエラー発生</summary>
    Friend Const SKDV_STS_CALIB As Integer = &H20313000                  '540094464

    ''' <summary>キャリブレーションマスク値</summary>
    Friend Const SKDV_STS_CALIB_MASK As Integer = &HFFFFFF00

    '/* キャリブレーション詳細　*/

    ' /* バックグラウンドのピーク画素値が白色閾値以上であることチェック */
    '//* ヘアー用のキャリブレーションエラー*/
    Friend Const SKDV_STS_CALIB_CHK_BG_EVEN_BL_F_ERR As Integer = &H20313010                      'エラーコード 540094480
    ''' <summary>
    ''' In every front/back pair of calibration codes, the _F name has an even low byte and its _B
    ''' partner the next odd value; for example, BL_F is 0x20313010 and BL_B is 0x20313011. Within
    ''' this block, code And 1 therefore tells the two sides apart.
    ''' </summary>
    Friend Const SKDV_STS_CALIB_CHK_BG_EVEN_BL_B_ERR As Integer = &H20313011                      'エラーコード 540094481
    Friend Const SKDV_STS_CALIB_CHK_BG_EVEN_WH_F_ERR As Integer = &H20313012
    Friend Const SKDV_STS_CALIB_CHK_BG_EVEN_WH_B_ERR As Integer = &H20313013
    Friend Const SKDV_STS_CALIB_CHK_BG_DIFF_F_ERR As Integer = &H20313014
    Friend Const SKDV_STS_CALIB_CHK_BG_DIFF_B_ERR As Integer = &H20313015

    '//* ベース用のキャリブレーションエラー*/
    Friend Const SKDV_STS_CALIB_CIS_BS_BLACK_EVEN_F_ERR As Integer = &H20313020                   'エラーコード 540094496
    ''' <summary>
    ''' Base-calibration codes use 0x20313020 to 0x20313039. The EVEN checks take 0x20 to 0x29, two
    ''' values per colour in the order black, white, red, green, blue.
    ''' </summary>
    Friend Const SKDV_STS_CALIB_CIS_BS_BLACK_EVEN_B_ERR As Integer = &H20313021                   'エラーコード 540094497
    Friend Const SKDV_STS_CALIB_CIS_BS_WHITE_EVEN_F_ERR As Integer = &H20313022                   'エラーコード 540094498
    Friend Const SKDV_STS_CALIB_CIS_BS_WHITE_EVEN_B_ERR As Integer = &H20313023                   'エラーコード 540094499
    Friend Const SKDV_STS_CALIB_CIS_BS_RED_EVEN_F_ERR As Integer = &H20313024                     'エラーコード 540094500
    Friend Const SKDV_STS_CALIB_CIS_BS_RED_EVEN_B_ERR As Integer = &H20313025                     'エラーコード 540094501
    Friend Const SKDV_STS_CALIB_CIS_BS_GREEN_EVEN_F_ERR As Integer = &H20313026                   'エラーコード 540094502
    Friend Const SKDV_STS_CALIB_CIS_BS_GREEN_EVEN_B_ERR As Integer = &H20313027                   'エラーコード 540094503
    Friend Const SKDV_STS_CALIB_CIS_BS_BLUE_EVEN_F_ERR As Integer = &H20313028                    'エラーコード 540094504
    Friend Const SKDV_STS_CALIB_CIS_BS_BLUE_EVEN_B_ERR As Integer = &H20313029                    'エラーコード 540094505
    ''' <summary>
    ''' The second base set takes 0x30 to 0x39 in the same colour order, starting with BLACK_UPPER
    ''' and continuing with the WHITE, RED, GREEN and BLUE RANGE pairs.
    ''' </summary>
    Friend Const SKDV_STS_CALIB_CIS_BS_BLACK_UPPER_F_ERR As Integer = &H20313030                  'エラーコード 540094512
    Friend Const SKDV_STS_CALIB_CIS_BS_BLACK_UPPER_B_ERR As Integer = &H20313031                  'エラーコード 540094513
    Friend Const SKDV_STS_CALIB_CIS_BS_WHITE_RANGE_F_ERR As Integer = &H20313032                  'エラーコード 540094514
    Friend Const SKDV_STS_CALIB_CIS_BS_WHITE_RANGE_B_ERR As Integer = &H20313033                  'エラーコード 540094515
    Friend Const SKDV_STS_CALIB_CIS_BS_RED_RANGE_F_ERR As Integer = &H20313034                    'エラーコード 540094516
    Friend Const SKDV_STS_CALIB_CIS_BS_RED_RANGE_B_ERR As Integer = &H20313035                    'エラーコード 540094517
    Friend Const SKDV_STS_CALIB_CIS_BS_GREEN_RANGE_F_ERR As Integer = &H20313036                  'エラーコード 540094518
    Friend Const SKDV_STS_CALIB_CIS_BS_GREEN_RANGE_B_ERR As Integer = &H20313037                  'エラーコード 540094519
    Friend Const SKDV_STS_CALIB_CIS_BS_BLUE_RANGE_F_ERR As Integer = &H20313038                   'エラーコード 540094520
    Friend Const SKDV_STS_CALIB_CIS_BS_BLUE_RANGE_B_ERR As Integer = &H20313039                   'エラーコード 540094521
    ''' <summary>
    ''' The PL_UPPER pair at 0x40 and 0x41 is the highest pair whose code, ANDed with
    ''' SKDV_STS_CALIB_MASK, still gives SKDV_STS_CALIB (0x20313000).
    ''' </summary>
    Friend Const SKDV_STS_CALIB_CHK_PL_UPPER_F_ERR As Integer = &H20313040                        'エラーコード 540094528
    Friend Const SKDV_STS_CALIB_CHK_PL_UPPER_B_ERR As Integer = &H20313041                        'エラーコード 540094529
    ''' <summary>
    ''' The two LS codes, 0x20313101 and 0x20313102, lie in the 0x203131xx page. ANDed with
    ''' SKDV_STS_CALIB_MASK they give 0x20313100 rather than SKDV_STS_CALIB, so a mask test against
    ''' SKDV_STS_CALIB alone does not match them.
    ''' </summary>
    Friend Const SKDV_STS_CALIB_LS_UPPER_LEVEL_ERR As Integer = &H20313101                        'エラーコード 540094721
    Friend Const SKDV_STS_CALIB_LS_UNDER_LEVEL_ERR As Integer = &H20313102                        'エラーコード 540094722

#End Region


#Region "状態フラグ(機器からの戻り値イベントデータ)"

    '--------- 状態フラグ ---------

    Friend Const SKDV_STS_DEVICE_ST_MASK As Integer = &HFFFFF800             '-2048
    ''' <summary>
    ''' STA_MASK clears only the face and difference fields (bits 0 to 6) and keeps the prefix plus
    ''' both state fields. A reported 0x200208A3 becomes 0x20020880, which is ST_A1. The wider
    ''' ST_MASK also clears bits 7 to 10 and gives 0x20020800, which is STS1_A.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_STA_MASK As Integer = &HFFFFFF80            '-128
    ''' <summary>
    ''' FACE_MASK keeps bits 5 and 6 in place, so the result is compared with the FACE constants
    ''' directly, without shifting; 0x200208A3 gives 0x20, FACE_FRONT.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_FACE_MASK As Integer = &H00000060           '96
    ''' <summary>
    ''' DIF_MASK keeps bits 0 to 4, a value from 0 to 31; 0x200208A3 gives 3, DIF_C.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_DIF_MASK As Integer = &H0000001F            '31


    ''' <summary>
    ''' Each ST constant is a first-state value plus a second-state value, with the face and
    ''' difference bits zero. ST_A1 = STS1_A (0x20020800) + STS2_1 (0x80), so it must be compared
    ''' with a code already ANDed with STA_MASK, not with the raw code.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_ST_A1 As Integer = &H20020880               '537004160
    Friend Const SKDV_STS_DEVICE_ST_A2 As Integer = &H20020900               '537004288
    Friend Const SKDV_STS_DEVICE_ST_A3 As Integer = &H20020980               '537004416
    Friend Const SKDV_STS_DEVICE_ST_A4 As Integer = &H20020A00               '537004544
    Friend Const SKDV_STS_DEVICE_ST_A5 As Integer = &H20020A80               '537004672
    Friend Const SKDV_STS_DEVICE_ST_A6 As Integer = &H20020B00               '537004800
    ''' <summary>
    ''' ST_A8 = 0x20020800 + STS2_8 (0x400) = 0x20020C00.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_ST_A8 As Integer = &H20020C00               '537005056

    ''' <summary>
    ''' STS1_B is 0x20021000, so B1 to B7 are that value plus 0x80 to 0x380.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_ST_B1 As Integer = &H20021080               '537006208
    Friend Const SKDV_STS_DEVICE_ST_B2 As Integer = &H20021100               '537006336
    Friend Const SKDV_STS_DEVICE_ST_B3 As Integer = &H20021180               '537006464
    Friend Const SKDV_STS_DEVICE_ST_B4 As Integer = &H20021200               '537006592
    Friend Const SKDV_STS_DEVICE_ST_B5 As Integer = &H20021280               '537006720
    Friend Const SKDV_STS_DEVICE_ST_B6 As Integer = &H20021300               '537006848
    Friend Const SKDV_STS_DEVICE_ST_B7 As Integer = &H20021380               '537006976

    ''' <summary>
    ''' C is letter position 3, so its base is 3 × 0x800 = 0x1800 above the prefix and C1 is
    ''' 0x20021880.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_ST_C1 As Integer = &H20021880               '537008256
    Friend Const SKDV_STS_DEVICE_ST_C2 As Integer = &H20021900               '537008384
    Friend Const SKDV_STS_DEVICE_ST_C3 As Integer = &H20021980               '537008512
    Friend Const SKDV_STS_DEVICE_ST_C4 As Integer = &H20021A00               '537008640
    Friend Const SKDV_STS_DEVICE_ST_C5 As Integer = &H20021A80               '537008768
    Friend Const SKDV_STS_DEVICE_ST_C6 As Integer = &H20021B00               '537008896
    Friend Const SKDV_STS_DEVICE_ST_C7 As Integer = &H20021B80               '537009024

    Friend Const SKDV_STS_DEVICE_ST_D1 As Integer = &H20022080               '537010304
    Friend Const SKDV_STS_DEVICE_ST_D2 As Integer = &H20022100               '537010432
    Friend Const SKDV_STS_DEVICE_ST_D3 As Integer = &H20022180               '537010560
    Friend Const SKDV_STS_DEVICE_ST_D4 As Integer = &H20022200               '537010688
    Friend Const SKDV_STS_DEVICE_ST_D5 As Integer = &H20022280               '537010816
    Friend Const SKDV_STS_DEVICE_ST_D6 As Integer = &H20022300               '537010944

    Friend Const SKDV_STS_DEVICE_ST_E1 As Integer = &H20022880               '537012352
    Friend Const SKDV_STS_DEVICE_ST_E2 As Integer = &H20022900               '537012480
    Friend Const SKDV_STS_DEVICE_ST_E3 As Integer = &H20022980               '537012608
    Friend Const SKDV_STS_DEVICE_ST_E4 As Integer = &H20022A00               '537012736
    Friend Const SKDV_STS_DEVICE_ST_E5 As Integer = &H20022A80               '537012864
    Friend Const SKDV_STS_DEVICE_ST_E6 As Integer = &H20022B00               '537012992

    ''' <summary>
    ''' J and K are listed before F, but their values still follow letter position: J is 10 × 0x800
    ''' = 0x5000 and K is 11 × 0x800 = 0x5800.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_ST_J1 As Integer = &H20025080               '537022592
    Friend Const SKDV_STS_DEVICE_ST_J2 As Integer = &H20025100               '537022720
    Friend Const SKDV_STS_DEVICE_ST_J3 As Integer = &H20025180               '537022848
    Friend Const SKDV_STS_DEVICE_ST_J4 As Integer = &H20025200               '537022976
    Friend Const SKDV_STS_DEVICE_ST_J5 As Integer = &H20025280               '537023104
    Friend Const SKDV_STS_DEVICE_ST_J6 As Integer = &H20025300               '537023232
    Friend Const SKDV_STS_DEVICE_ST_J7 As Integer = &H20025380               '537023360
    Friend Const SKDV_STS_DEVICE_ST_J8 As Integer = &H20025400               '537023488
    Friend Const SKDV_STS_DEVICE_ST_J9 As Integer = &H20025480               '537023616

    Friend Const SKDV_STS_DEVICE_ST_K1 As Integer = &H20025880               '537024640
    Friend Const SKDV_STS_DEVICE_ST_K2 As Integer = &H20025900               '537024768
    Friend Const SKDV_STS_DEVICE_ST_K3 As Integer = &H20025980               '537024896

    ''' <summary>
    ''' F5 = STS1_F (0x20023000) + STS2_5 (0x280) = 0x20023280.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_ST_F5 As Integer = &H20023280               '537014912
    Friend Const SKDV_STS_DEVICE_ST_F6 As Integer = &H20023300               '537015040
    Friend Const SKDV_STS_DEVICE_ST_F7 As Integer = &H20023380               '537015168

    Friend Const SKDV_STS_DEVICE_ST_G1 As Integer = &H20023880               '537016448
    Friend Const SKDV_STS_DEVICE_ST_G2 As Integer = &H20023900               '537016576

    Friend Const SKDV_STS_DEVICE_ST_H1 As Integer = &H20024080               '537018496
    Friend Const SKDV_STS_DEVICE_ST_H2 As Integer = &H20024100               '537018624
    Friend Const SKDV_STS_DEVICE_ST_H3 As Integer = &H20024180               '537018752
    Friend Const SKDV_STS_DEVICE_ST_H4 As Integer = &H20024200               '537018880

    Friend Const SKDV_STS_DEVICE_ST_I1 As Integer = &H20024880               '537020544
    Friend Const SKDV_STS_DEVICE_ST_I2 As Integer = &H20024900               '537020672
    Friend Const SKDV_STS_DEVICE_ST_I3 As Integer = &H20024980               '537020800

    ''' <summary>
    ''' P is position 16, so 16 × 0x800 = 0x8000, and P1 is 0x20028080.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_ST_P1 As Integer = &H20028080               '537034880
    Friend Const SKDV_STS_DEVICE_ST_P2 As Integer = &H20028100               '537035008
    Friend Const SKDV_STS_DEVICE_ST_P3 As Integer = &H20028180               '537035136
    Friend Const SKDV_STS_DEVICE_ST_P4 As Integer = &H20028200               '537035264
    Friend Const SKDV_STS_DEVICE_ST_P5 As Integer = &H20028280               '537035392

    Friend Const SKDV_STS_DEVICE_ST_Q1 As Integer = &H20028880               '537036928
    Friend Const SKDV_STS_DEVICE_ST_Q2 As Integer = &H20028900               '537037056
    Friend Const SKDV_STS_DEVICE_ST_Q3 As Integer = &H20028980               '537037184
    Friend Const SKDV_STS_DEVICE_ST_Q4 As Integer = &H20028A00               '537037312

    Friend Const SKDV_STS_DEVICE_ST_R1 As Integer = &H20029080               '537038976
    Friend Const SKDV_STS_DEVICE_ST_R2 As Integer = &H20029100               '537039104
    Friend Const SKDV_STS_DEVICE_ST_R3 As Integer = &H20029180               '537039232
    Friend Const SKDV_STS_DEVICE_ST_R4 As Integer = &H20029200               '537039360
    Friend Const SKDV_STS_DEVICE_ST_R5 As Integer = &H20029280               '537039488
    Friend Const SKDV_STS_DEVICE_ST_R6 As Integer = &H20029300               '537039616

    ''' <summary>
    ''' S2 = STS1_S (0x20029800) + STS2_2 (0x100) = 0x20029900.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_ST_S2 As Integer = &H20029900               '537041152
    Friend Const SKDV_STS_DEVICE_ST_S3 As Integer = &H20029980               '537041280
    Friend Const SKDV_STS_DEVICE_ST_S4 As Integer = &H20029A00               '537041408

    Friend Const SKDV_STS_DEVICE_ST_T1 As Integer = &H2002A080               '537043072
    Friend Const SKDV_STS_DEVICE_ST_T2 As Integer = &H2002A100               '537043200
    Friend Const SKDV_STS_DEVICE_ST_T3 As Integer = &H2002A180               '537043328
    Friend Const SKDV_STS_DEVICE_ST_T4 As Integer = &H2002A200               '537043456
    Friend Const SKDV_STS_DEVICE_ST_T5 As Integer = &H2002A280               '537043584
    Friend Const SKDV_STS_DEVICE_ST_T6 As Integer = &H2002A300               '537043712

    ''' <summary>
    ''' Z is position 26, so 26 × 0x800 = 0xD000; Z7 adds 0x380 to give 0x2002D380.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_ST_Z1 As Integer = &H2002D080               '537055360
    Friend Const SKDV_STS_DEVICE_ST_Z2 As Integer = &H2002D100               '537055488
    Friend Const SKDV_STS_DEVICE_ST_Z3 As Integer = &H2002D180               '537055616
    Friend Const SKDV_STS_DEVICE_ST_Z4 As Integer = &H2002D200               '537055744
    Friend Const SKDV_STS_DEVICE_ST_Z5 As Integer = &H2002D280               '537055872
    Friend Const SKDV_STS_DEVICE_ST_Z6 As Integer = &H2002D300               '537056000
    Friend Const SKDV_STS_DEVICE_ST_Z7 As Integer = &H2002D380               '537056128

    '--------- 状態 ---------

    Friend Const SKDV_STS_DEVICE_STS1_NONE As Integer = &H20020000           '537001984
    ''' <summary>
    ''' First-state values step by 0x800 above the 0x20020000 prefix: A is 1 × 0x800, B is 2 ×
    ''' 0x800, and so on to Z at 26 × 0x800, so bits 11 to 15 hold the letter's position. STS1_NONE
    ''' is the bare prefix (position 0) and has the same value as SKDV_STS_DEVICE_ERR.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_STS1_A As Integer = &H20020800          '537004032
    Friend Const SKDV_STS_DEVICE_STS1_B As Integer = &H20021000          '537006080
    Friend Const SKDV_STS_DEVICE_STS1_C As Integer = &H20021800          '537008128
    Friend Const SKDV_STS_DEVICE_STS1_D As Integer = &H20022000          '537010176
    Friend Const SKDV_STS_DEVICE_STS1_E As Integer = &H20022800          '537012224
    Friend Const SKDV_STS_DEVICE_STS1_F As Integer = &H20023000          '537014272
    Friend Const SKDV_STS_DEVICE_STS1_G As Integer = &H20023800          '537016320
    Friend Const SKDV_STS_DEVICE_STS1_H As Integer = &H20024000          '537018368
    Friend Const SKDV_STS_DEVICE_STS1_I As Integer = &H20024800          '537020416
    Friend Const SKDV_STS_DEVICE_STS1_J As Integer = &H20025000          '537022464
    Friend Const SKDV_STS_DEVICE_STS1_K As Integer = &H20025800          '537024512
    Friend Const SKDV_STS_DEVICE_STS1_L As Integer = &H20026000          '537026560
    Friend Const SKDV_STS_DEVICE_STS1_M As Integer = &H20026800          '537028608
    Friend Const SKDV_STS_DEVICE_STS1_N As Integer = &H20027000          '537030656
    Friend Const SKDV_STS_DEVICE_STS1_O As Integer = &H20027800          '537032704
    Friend Const SKDV_STS_DEVICE_STS1_P As Integer = &H20028000          '537034752
    Friend Const SKDV_STS_DEVICE_STS1_Q As Integer = &H20028800          '537036800
    Friend Const SKDV_STS_DEVICE_STS1_R As Integer = &H20029000          '537038848
    Friend Const SKDV_STS_DEVICE_STS1_S As Integer = &H20029800          '537040896
    Friend Const SKDV_STS_DEVICE_STS1_T As Integer = &H2002A000          '537042944
    Friend Const SKDV_STS_DEVICE_STS1_U As Integer = &H2002A800          '537044992
    Friend Const SKDV_STS_DEVICE_STS1_V As Integer = &H2002B000          '537047040
    Friend Const SKDV_STS_DEVICE_STS1_W As Integer = &H2002B800          '537049088
    Friend Const SKDV_STS_DEVICE_STS1_X As Integer = &H2002C000          '537051136
    Friend Const SKDV_STS_DEVICE_STS1_Y As Integer = &H2002C800          '537053184
    Friend Const SKDV_STS_DEVICE_STS1_Z As Integer = &H2002D000          '537055232
    ''' <summary>
    ''' AT uses position 31 (0xF800), the largest 5-bit value, above Z. No name here uses positions
    ''' 27 to 30.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_STS1_AT As Integer = &H2002F800         '537065472

    ''' <summary>
    ''' Second-state values fill bits 7 to 10: digit n is n × 0x80, so STS2_3 is 3 × 0x80 = 0x180.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_STS2_0 As Integer = &H00000000              '0
    Friend Const SKDV_STS_DEVICE_STS2_1 As Integer = &H00000080              '128
    Friend Const SKDV_STS_DEVICE_STS2_2 As Integer = &H00000100              '256
    Friend Const SKDV_STS_DEVICE_STS2_3 As Integer = &H00000180              '384
    Friend Const SKDV_STS_DEVICE_STS2_4 As Integer = &H00000200              '512
    Friend Const SKDV_STS_DEVICE_STS2_5 As Integer = &H00000280              '640
    Friend Const SKDV_STS_DEVICE_STS2_6 As Integer = &H00000300              '768
    Friend Const SKDV_STS_DEVICE_STS2_7 As Integer = &H00000380              '896
    Friend Const SKDV_STS_DEVICE_STS2_8 As Integer = &H00000400              '1024
    Friend Const SKDV_STS_DEVICE_STS2_9 As Integer = &H00000480              '1152
    ''' <summary>
    ''' STS2_AT is 15 × 0x80 = 0x780, the largest value those four bits can hold.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_STS2_AT As Integer = &H00000780         '1920

    '--------- STS_FACE ---------

    Friend Const SKDV_STS_DEVICE_FACE_BOTH As Integer = &H00000000           '0
    ''' <summary>
    ''' Face values are already shifted into bits 5 and 6: 0 for both, 0x20 for front, 0x40 for
    ''' back, 0x60 for same.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_FACE_FRONT As Integer = &H00000020          '32
    Friend Const SKDV_STS_DEVICE_FACE_BACK As Integer = &H00000040           '64
    ''' <summary>
    ''' FACE_SAME has both face bits set and so equals SKDV_STS_DEVICE_FACE_MASK (0x60).
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_FACE_SAME As Integer = &H00000060           '96

    '--------- STS_DIF ---------

    Friend Const SKDV_STS_DEVICE_DIF_NONE As Integer = &H00000000            '0
    ''' <summary>
    ''' Difference values count from 1 for A up to 26 (0x1A) for Z, the same letter positions the
    ''' first-state field uses.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_DIF_A As Integer = &H00000001               '1
    Friend Const SKDV_STS_DEVICE_DIF_B As Integer = &H00000002               '2
    Friend Const SKDV_STS_DEVICE_DIF_C As Integer = &H00000003               '3
    Friend Const SKDV_STS_DEVICE_DIF_D As Integer = &H00000004               '4
    Friend Const SKDV_STS_DEVICE_DIF_E As Integer = &H00000005               '5
    Friend Const SKDV_STS_DEVICE_DIF_F As Integer = &H00000006               '6
    Friend Const SKDV_STS_DEVICE_DIF_G As Integer = &H00000007               '7
    Friend Const SKDV_STS_DEVICE_DIF_H As Integer = &H00000008               '8
    Friend Const SKDV_STS_DEVICE_DIF_I As Integer = &H00000009               '9
    Friend Const SKDV_STS_DEVICE_DIF_J As Integer = &H0000000A               '10
    Friend Const SKDV_STS_DEVICE_DIF_K As Integer = &H0000000B               '11
    Friend Const SKDV_STS_DEVICE_DIF_L As Integer = &H0000000C               '12
    Friend Const SKDV_STS_DEVICE_DIF_M As Integer = &H0000000D               '13
    Friend Const SKDV_STS_DEVICE_DIF_N As Integer = &H0000000E               '14
    Friend Const SKDV_STS_DEVICE_DIF_O As Integer = &H0000000F               '15
    Friend Const SKDV_STS_DEVICE_DIF_P As Integer = &H00000010               '16
    Friend Const SKDV_STS_DEVICE_DIF_Q As Integer = &H00000011               '17
    Friend Const SKDV_STS_DEVICE_DIF_R As Integer = &H00000012               '18
    Friend Const SKDV_STS_DEVICE_DIF_S As Integer = &H00000013               '19
    Friend Const SKDV_STS_DEVICE_DIF_T As Integer = &H00000014               '20
    Friend Const SKDV_STS_DEVICE_DIF_U As Integer = &H00000015               '21
    Friend Const SKDV_STS_DEVICE_DIF_V As Integer = &H00000016               '22
    Friend Const SKDV_STS_DEVICE_DIF_W As Integer = &H00000017               '23
    Friend Const SKDV_STS_DEVICE_DIF_X As Integer = &H00000018               '24
    Friend Const SKDV_STS_DEVICE_DIF_Y As Integer = &H00000019               '25
    Friend Const SKDV_STS_DEVICE_DIF_Z As Integer = &H0000001A               '26
    ''' <summary>
    ''' DIF_AT is 31 (0x1F) and equals SKDV_STS_DEVICE_DIF_MASK, just as STS1_AT uses position 31 in
    ''' its own field.
    ''' </summary>
    Friend Const SKDV_STS_DEVICE_DIF_AT As Integer = &H0000001F          '31
#End Region

#End Region

End Module
