Friend Module SkDvSrSeriesPrm

#Region "Common"

    '--- General

    ''' <summary>True.</summary>
    Friend Const SKDV_TRUE As Integer = 1
    ''' <summary>False.</summary>
    Friend Const SKDV_FALSE As Integer = 0

    ''' <summary>600dpi(23622ppm)</summary>
    Friend Const DPI600_PPM As Integer = (23622)

    ''' <summary>300dpi(11811ppm)</summary>
    Friend Const DPI300_PPM As Integer = (11811)

    ''' <summary>200dpi(7874ppm)</summary>
    Friend Const DPI200_PPM As Integer = (7874)

    ''' <summary>150dpi(5906ppm)</summary>
    Friend Const DPI150_PPM As Integer = (5906)

    ''' <summary>100dpi(3937ppm)</summary>
    Friend Const DPI100_PPM As Integer = (3937)

    ' 3-state

    ''' <summary>Disabled.</summary>
    Friend Const SKDV_DISABLE As Integer = 0
    ''' <summary>Enabled.</summary>
    Friend Const SKDV_ENABLE As Integer = 1

    ''' <summary>Front face.</summary>
    Friend Const SKDV_FRONT As Integer = 0
    ''' <summary>Back face.</summary>
    Friend Const SKDV_BACK As Integer = 1
    ''' <summary>Amount of face.</summary>
    Friend Const SKDV_FACE_NUM As Integer = 2

    '--- Information

    '
    ' Device information structure.
    '
    ' 値/Value         プロダクト名/Product model  製品名/Product name
    '
    ' SR-2300          SR2300/MP_V1_0_0_0          SR-5500H
    ' SR-5500          SR5500/MP_V1_0_0_1          SR-5500H
    ' SR-3500          SR3500/MP_V1_0_0_2          SR-5500H
    ' SR-6000          SR6000/MP_V1_0_0_3          SR-5500H
    ' SR-6500          SR6500/MP_V1_0_0_4          SR-5500H
    ' SR-1800          SR1800/MP_V1_0_0_5          SR-1800
    ' SR-3500 HYBRID   SR3500/MP_V1_0_0_2         SR-5500H
    ' SR-6500 HYBRID   SR6500/MP_V1_0_0_6         SR-5500H
    ' SR-11000         SR11000/MP_V1_0_0_7         SR-11000
    ' SR-8000 HYBRID   SR8000/MP_V1_0_0_8         SR-8000H
    Friend Const SKDV_INFO_MODEL_LEN As Integer = 16
    ''' <summary>
    ''' SK_DV_MODULE_INFO uses this and SKDV_INFO_VER_LEN as the full array sizes, with no extra
    ''' byte added.
    ''' </summary>
    Friend Const SKDV_INFO_VER_LEN As Integer = 16
    ''' <summary>
    ''' 36 is the length of a GUID in hyphenated text form (8-4-4-4-12); szGuid holds 37 bytes.
    ''' </summary>
    Friend Const SKDV_GUID_LEN As Integer = 36
    ''' <summary>
    ''' The text lengths below exclude the terminator. SK_DEVICE_INFO adds one byte to each for the
    ''' trailing NUL, so "SR-8000 HYBRID" (14 characters) fits in the 15 + 1 = 16 byte szProduct.
    ''' Changing any of them changes the marshalled layout, which must match the driver's structure.
    ''' </summary>
    Friend Const SKDV_PRODUCT_STR_MAX As Integer = 15
    Friend Const SKDV_SERIAL_LEN As Integer = 9
    Friend Const SKDV_FIRM_VER_STR_MAX As Integer = 4
    Friend Const SKDV_FIRM_SUM_STR_MAX As Integer = 4
    Friend Const SKDV_HARD_VER_STR_MAX As Integer = 3

    ''' <summary>Scanner product SR-2300</summary>
    Friend Const SKDV_PRODUCT_SR2300 As String = "SR-2300"
    ''' <summary>Scanner product SR-5500</summary>
    Friend Const SKDV_PRODUCT_SR5500 As String = "SR-5500"
    ''' <summary>Scanner product SR-3500</summary>
    Friend Const SKDV_PRODUCT_SR3500 As String = "SR-3500"
    ''' <summary>Scanner product SR-6000</summary>
    Friend Const SKDV_PRODUCT_SR6000 As String = "SR-6000"
    ''' <summary>Scanner product SR-6500</summary>
    Friend Const SKDV_PRODUCT_SR6500 As String = "SR-6500"
    ''' <summary>Scanner product SR-1800</summary>
    Friend Const SKDV_PRODUCT_SR1800 As String = "SR-1800"
    ''' <summary>Scanner product SR-3500 HYBRID</summary>
    Friend Const SKDV_PRODUCT_SR3500HYBRID As String = "SR-3500 HYBRID"
    ''' <summary>Scanner product SR-6500 HYBRID</summary>
    Friend Const SKDV_PRODUCT_SR6500HYBRID As String = "SR-6500 HYBRID"
    ''' <summary>Scanner product SR-11000</summary>
    Friend Const SKDV_PRODUCT_SR11000 As String = "SR-11000"
    ''' <summary>Scanner product SR-8000 HYBRID</summary>
    Friend Const SKDV_PRODUCT_SR8000HYBRID As String = "SR-8000 HYBRID"

    ''' <summary>Identify the unit.</summary>
    Friend Const SKDV_OPT_UNIT_MASK As Integer = &HFFFF0000
    ''' <summary>Reader device - Front.</summary>
    Friend Const SKDV_OPT_UNIT_READER_F As Integer = &H80000000
    ''' <summary>Back reader device (with back-side reading devices). </summary>
    Friend Const SKDV_OPT_UNIT_READER_B As Integer = &H40000000&
    ''' <summary>Reader device - Barcode.</summary>
    Friend Const SKDV_OPT_UNIT_BCR As Integer = &H20000000&
    ''' <summary>Reader device - Printer.</summary>
    Friend Const SKDV_OPT_UNIT_PRINTER As Integer = &H10000000&
    ''' <summary>Reader device - Stacker.</summary>
    Friend Const SKDV_OPT_UNIT_STACKER As Integer = &H8000000&
    ''' <summary>Image processing device - Primary.</summary>
    Friend Const SKDV_OPT_UNIT_IMAGE_1 As Integer = &H4000000&
    ''' <summary>Image processing device - Secondary.</summary>
    Friend Const SKDV_OPT_UNIT_IMAGE_2 As Integer = &H2000000&

    ''' <summary>Sensor type.</summary>
    Friend Const SKDV_OPT_SENSOR_TYPE_MASK As Integer = &HFF00&
    ''' <summary>
    ''' This is the shift count for the sensor type field. RED_VIS and INFRARED are given in place,
    ''' not shifted, so compare them with dwOption And SKDV_OPT_SENSOR_TYPE_MASK. For example, a
    ''' masked &amp;H100 is INFRARED and becomes 1 after a shift of 8. ERR (&amp;HFF00) has every
    ''' bit of the field set.
    ''' </summary>
    Friend Const SKDV_OPT_SENSOR_TYPE_BIT As Integer = 8
    Friend Const SKDV_OPT_SENSOR_TYPE_ERR As Integer = &HFF00
    Friend Const SKDV_OPT_SENSOR_TYPE_RED_VIS As Integer = &H0
    Friend Const SKDV_OPT_SENSOR_TYPE_INFRARED As Integer = &H100
    ''' <summary>Sensor pitch (physical resolution reading CIS).</summary>
    Friend Const SKDV_OPT_SENSOR_PITCH_MASK As Integer = &HFF&
    ''' <summary>
    ''' The shift is 0, so the masked value compares directly with pitch codes 1 to 10. ERR
    ''' (&amp;HFF) has all eight field bits set, and code 0 has no name.
    ''' </summary>
    Friend Const SKDV_OPT_SENSOR_PITCH_BIT As Integer = 0
    Friend Const SKDV_OPT_SENSOR_PITCH_ERR As Integer = &HFF
    Friend Const SKDV_OPT_SENSOR_PITCH_1P6INCH As Integer = 1
    Friend Const SKDV_OPT_SENSOR_PITCH_02INCH As Integer = 2
    Friend Const SKDV_OPT_SENSOR_PITCH_02INCH_S As Integer = 3
    Friend Const SKDV_OPT_SENSOR_PITCH_025INCH As Integer = 4
    Friend Const SKDV_OPT_SENSOR_PITCH_03INCH As Integer = 5
    Friend Const SKDV_OPT_SENSOR_PITCH_03INCH_F As Integer = 6
    Friend Const SKDV_OPT_SENSOR_PITCH_6MM As Integer = 7
    Friend Const SKDV_OPT_SENSOR_PITCH_02INCH_K As Integer = 8
    Friend Const SKDV_OPT_SENSOR_PITCH_02INCH_SP As Integer = 9
    Friend Const SKDV_OPT_SENSOR_PITCH_02INCH_C As Integer = 10

    ''' <summary>Function information on BCR unit.</summary>
    Friend Const SKDV_OPT_BARCODE_MASK As Integer = &HFF&
    ''' <summary>
    ''' Same pattern as the pitch field: mask &amp;HFF with no shift, codes 1 (V) and 2 (H), and
    ''' &amp;HFF for the error value.
    ''' </summary>
    Friend Const SKDV_OPT_BARCODE_BIT As Integer = 0
    Friend Const SKDV_OPT_BARCODE_ERR As Integer = &HFF
    Friend Const SKDV_OPT_BARCODE_V As Integer = 1
    Friend Const SKDV_OPT_BARCODE_H As Integer = 2

    ''' <summary>Presence of cartridge for printer unit.</summary>
    Friend Const SKDV_OPT_PRINTER_CARTRIDGE As Integer = &H80000000

    ''' <summary>Image device scanning side.</summary>
    Friend Const SKDV_OPT_IMAGE_FACE_MASK As Integer = &HF0000000
    ''' <summary>
    ''' Without a trailing &amp;, &amp;H80000000 and &amp;HC0000000 are Integer literals with the
    ''' sign bit set, so their values are negative. With overflow checks on, CUInt of them throws,
    ''' so mix them with the UInteger dwOption bit for bit. BOTH is FRONT Or BACK (&amp;H80000000 Or
    ''' &amp;H40000000 = &amp;HC0000000). A single-bit test is therefore also true for BOTH; mask
    ''' with SKDV_OPT_IMAGE_FACE_MASK and compare to tell them apart. Bit 31 is also
    ''' SKDV_OPT_UNIT_READER_F and SKDV_OPT_PRINTER_CARTRIDGE, and the constants alone do not say
    ''' which meaning applies.
    ''' </summary>
    Friend Const SKDV_OPT_IMAGE_FACE_FRONT As Integer = &H80000000
    Friend Const SKDV_OPT_IMAGE_FACE_BACK As Integer = &H40000000
    Friend Const SKDV_OPT_IMAGE_FACE_BOTH As Integer = &HC0000000

#End Region

#Region "Operation mode settings"

    '------------------------------------------------------------------------------
    ' Form operation settings
    '------------------------------------------------------------------------------
    ''' <summary>ID length of the device.</summary>
    Friend Const SKDV_ID_LEN As Integer = 20

    ''' <summary>Feed setting mode.</summary>
    Friend Const SKDV_FEED_MODE_AUTO As Integer = 0
    Friend Const SKDV_FEED_MODE_MANUAL As Integer = 1

    ''' <summary>
    ''' Per SK_DV_DEVICE_MODE, 0 means no limit and 1 to 99 are seconds.
    ''' </summary>
    Friend Const SKDV_FEED_TIME_MIN As Integer = 0
    Friend Const SKDV_FEED_TIME_MAX As Integer = 99

    ''' <summary>Warning ignored position.</summary>
    Friend Const SKDV_WARN_AUTO_REJECT As Integer = &H10000
    ''' <summary>
    ''' Each warning is a separate bit from bit 16 upward and the low 16 bits are unused. OR the
    ''' bits together into SK_DV_DEVICE_MODE.dwDisableWarning to ignore several warnings at once.
    ''' </summary>
    Friend Const SKDV_WARN_HOPPER_EMPTY As Integer = &H20000
    Friend Const SKDV_WARN_TM_ERROR As Integer = &H40000
    Friend Const SKDV_WARN_DF_ERROR As Integer = &H80000
    Friend Const SKDV_WARN_LEFT_SKEW As Integer = &H100000

    ''' <summary>Number of rows to activate skew correction of form side.</summary>
    Friend Const SKDV_MARKSKEW_ROW_DISABLE As Integer = 0
    Friend Const SKDV_MARKSKEW_ROW_MIN As Integer = 1
    Friend Const SKDV_MARKSKEW_ROW_MAX As Integer = 155

    ''' <summary>Level of skew correction of form side.</summary>
    Friend Const SKDV_MARKSKEW_LEVEL_MIN As Integer = 1
    Friend Const SKDV_MARKSKEW_LEVEL_MAX As Integer = 16

    '------------------------------------------------------------------------------
    ' Operation panel
    '------------------------------------------------------------------------------
    ''' <summary>Buzzer.</summary>
    Friend Const SKDV_BUZZER_DISABLE As Integer = 0
    Friend Const SKDV_BUZZER_MIN As Integer = 1
    Friend Const SKDV_BUZZER_MAX As Integer = 5
    Friend Const SKDV_BUZZER_TONE_A As Integer = 1
    Friend Const SKDV_BUZZER_TONE_B As Integer = 2
    Friend Const SKDV_BUZZER_TONE_C As Integer = 3

    ''' <summary>Power saving.</summary>
    Friend Const SKDV_SLEEPTIME_DISABLE As Integer = 0
    Friend Const SKDV_SLEEPTIME_MIN As Integer = 1
    Friend Const SKDV_SLEEPTIME_MAX As Integer = 60

    ''' <summary>
    ''' Same rule as the sleep time: 0 turns it off, otherwise 1 to 60 minutes.
    ''' </summary>
    Friend Const SKDV_STANDBYTIME_DISABLE As Integer = 0
    Friend Const SKDV_STANDBYTIME_MIN As Integer = 1
    Friend Const SKDV_STANDBYTIME_MAX As Integer = 60

    ''' <summary>Reading setting information structure.</summary>
    Friend Const SKDV_COL_MAX As Integer = 48
    Friend Const SKDV_ROW_MAX As Integer = 155

#End Region

#Region "Reading Setting"

    ''' <summary>
    ''' Methods run from 1 to 6 with no 0. SKDV_READMETHOD_CNT equals MAX - MIN + 1, so adding a
    ''' method means updating MIN, MAX and CNT together.
    ''' </summary>
    Friend Const SKDV_READ_FRONT_EDGE As Integer = 1
    Friend Const SKDV_READ_REAR_EDGE As Integer = 2
    Friend Const SKDV_READ_DIRECT As Integer = 3
    Friend Const SKDV_READ_FACOM As Integer = 4
    Friend Const SKDV_READ_BETWEEN_MARK_NS As Integer = 5
    Friend Const SKDV_READ_BETWEEN_MARK As Integer = 6
    ''' <summary>ReadMethod Min</summary>
    Friend Const SKDV_READMETHOD_MIN As Integer = 1
    ''' <summary>ReadMethod Max</summary>
    Friend Const SKDV_READMETHOD_MAX As Integer = 6
    ''' <summary>ReadMethod count</summary>
    Friend Const SKDV_READMETHOD_CNT As Integer = 6

    ''' <summary>Edge shift amount(back)</summary>
    Friend Const SKDV_READ_EDGE_CTRL_MIN1 As Integer = 1
    Friend Const SKDV_READ_EDGE_CTRL_MIN2 As Integer = 2
    Friend Const SKDV_READ_EDGE_CTRL_MAX As Integer = 9

    ''' <summary>Thickness setting</summary>
    Friend Const SKDV_THICKNESS_AUTO_DETECT As Integer = 0  ' (Automatic detection)
    Friend Const SKDV_THICKNESS_55_KG As Integer = 1        ' (0.055mm / 55kg)
    Friend Const SKDV_THICKNESS_72_KG As Integer = 2        ' (0.072mm / 72kg)
    Friend Const SKDV_THICKNESS_90_KG As Integer = 3        ' (0.090mm / 90kg)
    Friend Const SKDV_THICKNESS_110_KG As Integer = 4       ' (0.110mm / 110kg)
    Friend Const SKDV_THICKNESS_135_KG As Integer = 5       ' (0.135mm / 135kg)
    Friend Const SKDV_THICKNESS_MIN As Integer = 0
    Friend Const SKDV_THICKNESS_MAX As Integer = 5
    Friend Const SKDV_THICKNESS_CNT As Integer = 6

    ''' <summary>How to use the view side for error correction.
    ''' 直接較正する面：どちらでもない・Both sides
    ''' </summary>
    Friend Const SKDV_SIDE_NONE As Integer = 0  ' (Do not use)
    Friend Const SKDV_SIDE_BOTH As Integer = 1  ' (Both sides)
    Friend Const SKDV_SIDE_FRONT As Integer = 2 ' (Front)
    Friend Const SKDV_SIDE_BACK As Integer = 3  ' (Back)
    Friend Const SKDV_SIDE_MAX As Integer = 3   ' (Back)

#End Region

#Region "Scan Condition"

    ''' <summary>
    ''' 0 turns the form length check off. Any other value must lie in 1100 to 3556, and values from
    ''' 1 to 1099 are out of range.
    ''' </summary>
    Friend Const SKDV_FORMLENGTH_DISABLE As Integer = 0
    Friend Const SKDV_FORMLENGTH_MIN As Integer = 1100
    Friend Const SKDV_FORMLENGTH_MAX As Integer = 3556

    ''' <summary>Color
    ''' 読取色：カラー，グレースケール
    ''' </summary>
    Friend Const SKDV_LIGHT_COLOR As Integer = 0    ' (Color)
    Friend Const SKDV_LIGHT_GRAYSCALE As Integer = 1
    Friend Const SKDV_LIGHT_RED As Integer = 2
    Friend Const SKDV_LIGHT_GREEN As Integer = 3
    Friend Const SKDV_LIGHT_BLUE As Integer = 4
    Friend Const SKDV_LIGHT_MAX As Integer = 4

    ''' <summary>Resolution
    ''' 読取解像度：600dpi, 300dpi
    ''' SKRDRV enResoType
    ''' </summary>
    Friend Const SKDV_RESO_TYPE_600DPI As Integer = 0   ' (600dpi)
    Friend Const SKDV_RESO_TYPE_300DPI As Integer = 1   ' (300dpi)
    Friend Const SKDV_RESO_TYPE_200DPI As Integer = 2   ' (200dpi)
    Friend Const SKDV_RESO_TYPE_150DPI As Integer = 3   ' (150dpi)
    Friend Const SKDV_RESO_TYPE_100DPI As Integer = 4   ' (100dpi)
    Friend Const SKDV_RESO_TYPE_MAX As Integer = 4

    ''' <summary>Resolution mode
    ''' Resolution
    ''' Enumeration openable
    ''' SrExp resolution
    ''' It is a basic resolution that can be set during external setting
    ''' </summary>
    Friend Const SKDV_RESO_MODE_600DPI As Integer = 0   ' (600dpi)
    Friend Const SKDV_RESO_MODE_300DPI As Integer = 1   ' (300dpi)
    Friend Const SKDV_RESO_MODE_MAX As Integer = 1
    Friend Const SKDV_RESO_MODE_NUM As Integer = 2

    '------------------------------------------------------------------------------
    ' Others
    '------------------------------------------------------------------------------
    ''' <summary>Status information structure</summary>
    Friend Const SKDV_ST_LEN As Integer = 2

#End Region

#Region "Image Process Setting"

    ''' <summary>
    ''' MIN and MAX alias the end values, so a range check follows only if new types go at the end
    ''' and MAX is moved to them.
    ''' </summary>
    Friend Const SKIM_IMAGE_WB As Integer = 0
    Friend Const SKIM_IMAGE_GRAY As Integer = 1
    Friend Const SKIM_IMAGE_COLOR As Integer = 2
    Friend Const SKIM_COLOR_TYPE_MIN As Integer = SKIM_IMAGE_WB
    Friend Const SKIM_COLOR_TYPE_MAX As Integer = SKIM_IMAGE_COLOR

    ''' <summary>
    ''' Rotation codes count quarter turns, not degrees: degrees = code * 90, so code 3 means 270.
    ''' </summary>
    Friend Const SKIM_IMAGE_ROTATE_0 As Integer = 0
    Friend Const SKIM_IMAGE_ROTATE_90 As Integer = 1
    Friend Const SKIM_IMAGE_ROTATE_180 As Integer = 2
    Friend Const SKIM_IMAGE_ROTATE_270 As Integer = 3
    Friend Const SKIM_IMAGE_ROTATE_MIN As Integer = SKIM_IMAGE_ROTATE_0
    Friend Const SKIM_IMAGE_ROTATE_MAX As Integer = SKIM_IMAGE_ROTATE_270

    Friend Const SKIM_IMAGE_RESOLUTION_MIN As Integer = 50
    Friend Const SKIM_IMAGE_RESOLUTION_MAX As Integer = 600

    ''' <summary>
    ''' The encoder codes are contiguous from 0 to 4, and MIN/MAX alias the first and last.
    ''' </summary>
    Friend Const SKIM_ENCODE_BMP As Integer = 0
    Friend Const SKIM_ENCODE_GIF As Integer = 1
    Friend Const SKIM_ENCODE_JPEG As Integer = 2
    Friend Const SKIM_ENCODE_PNG As Integer = 3
    Friend Const SKIM_ENCODE_TIFF As Integer = 4
    Friend Const SKIM_ENCODE_MIN As Integer = SKIM_ENCODE_BMP
    Friend Const SKIM_ENCODE_MAX As Integer = SKIM_ENCODE_TIFF

    ''' <summary>
    ''' JPEG 品質
    ''' JPEG compression quality
    ''' </summary>
    Friend Const SKIM_ENCODE_JPEG_PRM_MIN As Integer = 0
    Friend Const SKIM_ENCODE_JPEG_PRM_MAX As Integer = 100

    ''' <summary>
    ''' TIFF 圧縮形式
    ''' Compression format in TIFF
    ''' </summary>
    Friend Const SKIM_ENCODE_TIFF_PRM_LZW As Integer = &H2 '2'
    Friend Const SKIM_ENCODE_TIFF_PRM_NONE As Integer = &H6 '6'
#End Region

#Region "Sensor bit"

    ''' <summary>
    ''' These are UInteger bit flags, so test them with And. They are not ordered and not
    ''' consecutive: for example &amp;H100 follows &amp;H1000 in the list, and
    ''' SKDV_SENSOR_BIT_STK_CVR1 is noted for SR-11000.
    ''' </summary>
    Friend Const SKDV_SENSOR_BIT_OUTPS As UInteger = &H20
    Friend Const SKDV_SENSOR_BIT_RDPS As UInteger = &H10
    Friend Const SKDV_SENSOR_BIT_INPS As UInteger = &H8
    Friend Const SKDV_SENSOR_BIT_PS0 As UInteger = &H4
    Friend Const SKDV_SENSOR_BIT_UPPS As UInteger = &H2
    Friend Const SKDV_SENSOR_BIT_DWPS As UInteger = &H1
    Friend Const SKDV_SENSOR_BIT_SKS As UInteger = &H1000
    Friend Const SKDV_SENSOR_BIT_MAIN_CVR As UInteger = &H100
    Friend Const SKDV_SENSOR_BIT_SPS As UInteger = &H40000
    Friend Const SKDV_SENSOR_BIT_MPS As UInteger = &H20000
    Friend Const SKDV_SENSOR_BIT_P2PS As UInteger = &H10000
    Friend Const SKDV_SENSOR_BIT_STK_CVR1 As UInteger = &H1000000 '  // SR-11000

#End Region

    ' クラシックはほぼ未対応

#Region "eject command parameter data"

    ''' <summary>
    ''' Eject codes start at 1. The *_NEXT variants pair with MAIN and SELECT.
    ''' </summary>
    Friend Const SKDV_EJECT_MAIN As Integer = 1
    Friend Const SKDV_EJECT_SELECT As Integer = 2
    Friend Const SKDV_EJECT_MAIN_NEXT As Integer = 3
    Friend Const SKDV_EJECT_SELECT_NEXT As Integer = 4

#End Region

#Region "Barcode Option"

    Friend Const SKDV_BCR_READING_AREA_MAX As Integer = 20
    Friend Const SKDV_BCR_AREA_MAX As Integer = 10
    ''' <summary>
    ''' Every barcode type is a distinct bit, and they can be ORed together. All of them, QR
    ''' (&amp;H1000000) included, lie below bit 31, so converting the combined value to the Integer
    ''' dwEnableBcType fields cannot overflow.
    ''' </summary>
    Friend Const SKDV_BCR_CODE39 As UInteger = &H1
    Friend Const SKDV_BCR_ITF As UInteger = &H2
    Friend Const SKDV_BCR_NW7 As UInteger = &H4
    Friend Const SKDV_BCR_JAN_EAN_UPC As UInteger = &H8
    Friend Const SKDV_BCR_CODE128 As UInteger = &H10
    Friend Const SKDV_BCR_INDUSTRIAL2OF5 As UInteger = &H20
    Friend Const SKDV_BCR_COOP2OF5 As UInteger = &H40
    Friend Const SKDV_BCR_CODE93 As UInteger = &H80
    Friend Const SKDV_BCR_JAN_EAN_8 As UInteger = &H100
    Friend Const SKDV_BCR_JAN_EAN_13 As UInteger = &H200
    Friend Const SKDV_BCR_UPC_A As UInteger = &H400
    Friend Const SKDV_BCR_UPC_E As UInteger = &H800
    Friend Const SKDV_BCR_QR As UInteger = &H1000000

#End Region

#Region "Printer Struct Info"

    ''' <summary>
    ''' The print buffer size is 42.
    ''' </summary>
    Friend Const SKDV_PRINT_BUFFER_SIZE As Integer = 42
    ''' <summary>
    ''' Orientation and print mode codes start at 1, and 0 matches neither constant.
    ''' </summary>
    Friend Const SKDV_PRINT_ORIENT_0 As Integer = 1
    Friend Const SKDV_PRINT_ORIENT_180 As Integer = 2
    Friend Const SKDV_PRINT_MODE_AFTER_FEED As Integer = 1
    Friend Const SKDV_PRINT_MODE_FEED_AND_PRINT As Integer = 2

#End Region

#Region "Calibration progress"
    ''' <summary>
    ''' Calibration steps are numbered in the order they run, from START (0) to END (12).
    ''' </summary>
    Friend Const SKDV_CALIB_SEQ_START As Integer = 0
    Friend Const SKDV_CALIB_SEQ_GET_INFO As Integer = 1
    Friend Const SKDV_CALIB_SEQ_FIRST_FEED As Integer = 2
    Friend Const SKDV_CALIB_SEQ_CHK_BACKGROUND As Integer = 3
    Friend Const SKDV_CALIB_SEQ_START_FEED As Integer = 4
    Friend Const SKDV_CALIB_SEQ_ADJ_LED_ONTIME As Integer = 5
    Friend Const SKDV_CALIB_SEQ_SET_LED_ONTIME As Integer = 6
    Friend Const SKDV_CALIB_SEQ_CIS_BASE As Integer = 7
    Friend Const SKDV_CALIB_SEQ_CHK_CIS_BASE As Integer = 8
    Friend Const SKDV_CALIB_SEQ_SAVE As Integer = 9
    Friend Const SKDV_CALIB_SEQ_END_FEED As Integer = 10
    Friend Const SKDV_CALIB_SEQ_CHK_PLATEN As Integer = 11
    Friend Const SKDV_CALIB_SEQ_END As Integer = 12
    Friend Const SKDV_CALIB_PROG_LOWER As Integer = 0
    ''' <summary>
    ''' SKDV_CALIB_SEQ_END * 100 \ SKDV_CALIB_SEQ_END works out to 1200 \ 12 = 100. Integer division
    ''' of N * 100 by N gives exactly 100 for any nonzero N, so adding steps keeps the upper bound
    ''' at 100. A value of 0 would fail to compile as a constant division by zero.
    ''' </summary>
    Friend Const SKDV_CALIB_PROG_UPPER As Integer = SKDV_CALIB_SEQ_END * 100 \ SKDV_CALIB_SEQ_END
#End Region

#Region "Common structures."

    ''' <summary>Volume of buzzer sound.</summary>
    Friend Structure Buzzer
        ''' <summary>
        ''' VB structures are laid out sequentially by default. Field order and type here must match
        ''' the driver's structure, and reordering fields breaks every call that passes this
        ''' structure.
        ''' </summary>
        Friend iVol As Integer      ' (disabled / Min(1) - Max(5))
        Friend iTone As Integer    ' (disabled / Min(1) - Max(3))
    End Structure

    ''' <summary>Skew correction.</summary>
    Friend Structure MarkSkew
        Friend iRow As Integer            ' (1 - 155)
        Friend iLevel As Integer          ' (1 - 16)
    End Structure

    ''' <summary>Setting value of energy saving time.</summary>
    Friend Structure PSaving
        Friend iSleep As Integer        ' (disabled / Min(1) - Max(60)(min))
        Friend iStandby As Integer    ' (disabled / Min(1) - Max(60)(min))
    End Structure

    ''' <summary>
    ''' This matches the Win32 RECT layout: four 32-bit values in left, top, right, bottom order.
    ''' </summary>
    Friend Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    ''' <summary>
    ''' Two 32-bit extents, cx then cy, in the Win32 SIZE order.
    ''' </summary>
    Friend Structure SIZE
        Public cx As Integer
        Public cy As Integer
    End Structure

    'Typedef struct tagSkDevInfo
    ''' <summary>Device information structure.</summary>
    ''' <remarks>Refer to <see cref="Scanner.SKDV_GetDeviceInfo">SKDV_GetDeviceInfo</see></remarks>
    Friend Structure SK_DEVICE_INFO
        ''' <summary>GUID of device. When not available "\0" is set.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_GUID_LEN + 1)>
        Friend szGuid As Byte()
        ''' <summary>Product model of device. When not available "\0" is set.<br/>
        ''' プロダクト名/Product model  製品名/Product name<br/><br/>
        ''' SR-2300          SR2300/MP_V1_0_0_0          SR-5500H<br/>
        ''' SR-5500          SR5500/MP_V1_0_0_1          SR-5500H<br/>
        ''' SR-3500          SR3500/MP_V1_0_0_2          SR-5500H<br/>
        ''' SR-6000          SR6000/MP_V1_0_0_3          SR-5500H<br/>
        ''' SR-6500          SR6500/MP_V1_0_0_4          SR-5500H<br/>
        ''' SR-1800          SR1800/MP_V1_0_0_5          SR-1800 <br/>
        ''' SR-3500 HYBRID   SR3500/MP_V1_0_0_2         SR-5500H<br/>
        ''' SR-6500 HYBRID   SR6500/MP_V1_0_0_6         SR-5500H<br/>
        ''' SR-11000         SR11000/MP_V1_0_0_7         SR-11000<br/>
        ''' SR-8000 HYBRID   SR8000/MP_V1_0_0_8         SR-8000H<br/>
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_PRODUCT_STR_MAX + 1)>
        Friend szProduct As Byte()
        ''' <summary>Serial number of device. When not available "\0" is set.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_SERIAL_LEN + 1)>
        Friend szSerialNo As Byte()
        ''' <summary>Firmware version. When not available "\0" is set.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_FIRM_VER_STR_MAX + 1)>
        Friend szFirmVer As Byte()
        ''' <summary>Firmware check-sum. When not available "\0" is set.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_FIRM_SUM_STR_MAX + 1)>
        Friend szFirmSum As Byte()
        ''' <summary>Hardware version. When not available "\0" is set.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_HARD_VER_STR_MAX + 1)>
        Friend szHardVer As Byte()
        ''' <summary>Option information.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.I4)>
        Friend dwOption As UInteger
    End Structure

    ''' <summary>Main structure device info.</summary>
    ''' <remarks>
    ''' Refer to <see cref="Scanner.SKDV_GetDeviceInfo">SKDV_GetDeviceInfo</see><br/>
    ''' Refer to <see cref="SK_DEVICE_INFO">SK_DEVICE_INFO</see>
    ''' </remarks>
    Friend Structure SK_DV_DEVICE_INFO
        ''' <summary>Main device.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)>
        Friend Main As SK_DEVICE_INFO
        ''' <summary>Reader device.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_FACE_NUM)>
        Friend Reader As SK_DEVICE_INFO()
        ''' <summary>BCR.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)>
        Friend Bcr As SK_DEVICE_INFO
        ''' <summary>Printer.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)>
        Friend Printer As SK_DEVICE_INFO
        ''' <summary>Stacker.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)>
        Friend Stacker As SK_DEVICE_INFO
        ''' <summary>Image-processor (1).</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)>
        Friend Image1 As SK_DEVICE_INFO
        ''' <summary>Image-processor (2).</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)>
        Friend Image2 As SK_DEVICE_INFO
    End Structure

    ''' <summary>Module information.</summary>
    Friend Structure SK_DV_MODULE_INFO
        ''' <summary>Model.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_INFO_MODEL_LEN)>
        Friend ReszModel As Byte()
        ''' <summary>Version.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_INFO_VER_LEN)>
        Friend szVersion As Byte()
    End Structure

    ''' <summary>Device status.</summary>
    ''' <remarks>
    ''' Refer to <see cref="Scanner.SKDV_GetDeviceStatusEx">SKDV_GetDeviceStatusEx</see>
    ''' </remarks>
    Friend Structure SK_DV_DEVICE_STATUS_CHAR
        ''' <summary>Status 1.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_ST_LEN)>
        Friend ST1 As Byte()
        ''' <summary>Status 2.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_ST_LEN)>
        Friend ST2 As Byte()
        ''' <summary>Device information 1.</summary>
        Public DIF1 As Byte
        ''' <summary>Device information 2.</summary>
        Public DIF2 As Byte
    End Structure

    ''' <summary>Operation mode.</summary>
    ''' <remarks>
    ''' Refer to <see cref="Buzzer">Buzzer</see><br/>
    ''' Refer to <see cref="MarkSkew">MarkSkew</see><br/>
    ''' Refer to <see cref="PSaving">PSaving</see><br/>
    ''' </remarks>
    Friend Structure SK_DV_DEVICE_MODE
        ''' <summary>Feed setting mode.</summary>
        Friend iFeedMode As Integer        ' (0:SKDV_FEED_MODE_AUTO / 1:SKDV_FEED_MODE_MANUAL)
        ''' <summary>Feed time.</summary>
        Friend iFeedTime As Integer        ' (0:offimitations / Min(1) - Max(99)[Second])
        ''' <summary>Warning ignored position.</summary>
        Friend dwDisableWarning As UInteger ' 0x00010000:Ignore detection of auto-rejection
        ' 0x00020000:Ignore ID card empty detection
        ' 0x00040000:Ignore error detection for the other device on Thickness
        ' 0x00080000:Ignore error detection for the other device on Double Feed
        ' 0x00100000:Ignore detection of left-side skew
        ''' <summary>Skew.</summary>
        Friend MarkSkew As MarkSkew ' (Min(1) - Max(16))
        ''' <summary>Operation panel.</summary>
        Friend iPanelOperation As Integer    ' 0:Start operation by [START] key
        ' 1:Start operation by [ON LINE] pressing, and end operation by [ON LINE] again.
        ''' <summary>Buzzer.</summary>
        Friend Buzzer As Buzzer
        ''' <summary>Power saving.</summary>
        Friend PSaving As PSaving
    End Structure

#End Region

#Region "Reading structures."

    ''' <summary>Form reading.</summary>
    ''' <remarks>
    ''' Refer to <see cref="MarkSkew">MarkSkew</see>
    ''' </remarks>
    Friend Structure SK_DV_MARK_CONF
        ''' <summary>Reading back side.</summary>
        Friend iBackSideReading As Integer    ' (0:SKDV_SIDE_NONE/2:SKDV_SIDE_FRONT/3:SKDV_SIDE_BACK)
        ''' <summary>Column to be read in mark format (from left).</summary>
        Friend iColumns As Integer            ' (Min(1) - Max(48))
        ''' <summary>Method of reading mark.</summary>
        Friend iReadingMethod As Integer        ' (1:SKDV_READ_FRONT_EDGE/
        ' 2:SKDV_READ_REAR_EDGE
        ' 3:SKDV_READ_DIRECT
        ' 4:SKDV_READ_FACOM
        ' 5:SKDV_READ_BETWEEN_MARK_NS
        ' 6:SKDV_READ_BETWEEN_MARK)
        ''' <summary>Value of reading starting point at intermediate mark (in 0.1mm).</summary>
        Friend iCtrlMultiple As Integer        ' (Min(1) - Max(9))
        ''' <summary>Thickness Type.</summary>
        Friend iThicknessType As Integer        ' (0:SKDV_THICKNESS_AUTO_DETECT /
        ' 1:SKDV_THICKNESS_55_KG /
        ' 2:SKDV_THICKNESS_72_KG /
        ' 3:SKDV_THICKNESS_90_KG /
        ' 4:SKDV_THICKNESS_110_KG /
        ' 5:SKDV_THICKNESS_135_KG )
    End Structure

    ''' <summary>Form reading settings.</summary>
    Friend Structure SK_DV_MARK_INFO
        ''' <summary>Rows and columns information<br/></summary>
        Public iType As Integer            ' (0:SKDV_MARK_NONE/
        ' 1:SKDV_MARK_54000/
        ' 3:SKDV_MARK_18000/
        ' 4:SKDV_MARK_13500/
        ' 5:SKDV_MARK_18050/
        ' 6:SKDV_MARK_18000 Hybrid/
        ' 7:SKDV_MARK_13500 Hybrid)
        Public iRows As Integer            ' (1 - 155)
        ''' <summary>Columns information.</summary>
        Public iColumns As Integer            ' (1 - 48)
    End Structure

#End Region

#Region "Scan structures."
    ''' <summary>Scan conditions.</summary>
    ''' <remarks>
    ''' Refer to <see cref="SIZE">SIZE</see>
    ''' </remarks>
    Friend Structure SK_DV_IMAGE_CONF
        ' Size of image data to read on device.
        ' Except binary setting, only light is taken into account
        ' Format can be read by device should be defined in SKIM_SETIMAGESET
        ' SKIM_IF_FORMAT groups. When unaccepted value is specified, SK_ERR_PARAM
        ' is returned by API.
        ''' <summary>Scanning side.</summary>
        Friend iScanningSide As Integer            ' (0:SKDV_FRONT / 1:SKDV_BACK)
        ''' <summary>Scanning.</summary>
        Friend iScanCtrlType As Integer            ' (0:SKDV_FORMLENGTH_DISABLE / 1:SKDV_FORMLENGTH_ENABLE)
        ''' <summary>Form length.</summary>
        Friend iFormLengthMin As Integer           ' (210.0 - 431.8)
        Friend iFormLengthMax As Integer           ' (210.0 - 431.8)
        ''' <summary>Reading color (Color names are used. Refer to <see cref="Scanner.enMsColor">enMsColor</see>).</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_FACE_NUM)>
        Friend iLightColor As Integer()            ' (0:SKDV_LIGHT_COLOR /
        ' 1:SKDV_LIGHT_GRAYSCALE /
        ' 2:SKDV_LIGHT_RED /
        ' 3:SKDV_LIGHT_GREEN /
        ' 4:SKDV_LIGHT_BLUE)

        ''' <summary>Reading resolution X (Resolution names are used. Refer to <see cref="Scanner.enReotype">enReotype</see>).</summary>
        ' For X-axial reading resolution (dpi)
        Friend iResoType As Integer            ' (0:SKDV_RESO_TYPE_600DPI / 1:SKDV_RESO_TYPE_300DPI)  *Binary
        ' (0:SKDV_RESO_TYPE_600DPI / 1:SKDV_RESO_TYPE_300DPI / 2:SKDV_RESO_TYPE_200DPI / 3:SKDV_RESO_TYPE_150DPI / 4:SKDV_RESO_TYPE_100DPI)   *Except Binary
        ''' <summary>Reading resolution Y (Resolution names are used. Refer to <see cref="Scanner.enReotype">enReotype</see>).</summary>
        ' For Y-axial reading resolution (dpi)
        Friend iResoTypeY As Integer           ' (0:SKDV_RESO_TYPE_600DPI / 1:SKDV_RESO_TYPE_300DPI)  *Binary
        ' (0:SKDV_RESO_TYPE_600DPI / 1:SKDV_RESO_TYPE_300DPI / 2:SKDV_RESO_TYPE_200DPI / 3:SKDV_RESO_TYPE_150DPI / 4:SKDV_RESO_TYPE_100DPI)   *Except Binary
    End Structure

    ''' <summary>Extended scan conditions.</summary>
    Friend Structure SK_DV_IMAGE_CONF_EX
        ''' <summary>Size of the structure.</summary>
        Public iSize As Integer
        ''' <summary>Settings of each face.</summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_FACE_NUM)>
        Public Face As SK_DV_IMAGE_CONF_EX_FACE()
    End Structure

    ''' <summary>Extended scan conditions of one face.</summary>
    Friend Structure SK_DV_IMAGE_CONF_EX_FACE
        ''' <summary>
        ''' The settings of one face. SK_DV_IMAGE_CONF_EX.Face holds exactly SKDV_FACE_NUM (2) of
        ''' these, indexed by SKDV_FRONT (0) and SKDV_BACK (1).
        ''' </summary>
        Public iEnable As Integer          ' (0:SKDV_DISABLE / 1:SKDV_ENABLE)
        Public iColorType As Integer       ' (0:SKIM_IMAGE_WB / 1:SKIM_IMAGE_GRAY / 2:SKIM_IMAGE_COLOR)
        Public iEncoder As Integer         ' (SKIM_ENCODE_MIN - SKIM_ENCODE_MAX)
        ''' <summary>
        ''' This holds the encoder parameter for iEncoder: SKIM_ENCODE_JPEG_PRM_MIN to MAX (0 to
        ''' 100) for JPEG, or a SKIM_ENCODE_TIFF_PRM_* value for TIFF.
        ''' </summary>
        Public iParam As Integer
        Public iRotate As Integer          ' (SKIM_IMAGE_ROTATE_MIN - SKIM_IMAGE_ROTATE_MAX)
        ''' <summary>
        ''' This field takes SKDV_RESO_MODE_* values, a separate two-value set. Only codes 0 and 1
        ''' mean the same dpi as in SKDV_RESO_TYPE_*.
        ''' </summary>
        Public iResoMode As Integer        ' (0:SKDV_RESO_MODE_600DPI / 1:SKDV_RESO_MODE_300DPI)
        Public iResolution As Integer      ' (SKIM_IMAGE_RESOLUTION_MIN - SKIM_IMAGE_RESOLUTION_MAX)
    End Structure

    ''' <summary>Image data settings.</summary>
    Friend Structure SK_DV_IMAGE_DATA_CONF
        Public iFace As Integer
        Public rectCutout As RECT
        Public iColorType As Integer
        Public iRotate As Integer
        Public iResolution As Integer
        Public iOption As Integer
    End Structure

    ''' <summary>Image file settings.</summary>
    Friend Structure SK_DV_IMAGE_FILE_CONF
        Public iEncoder As Integer
        Public iParam As Integer
    End Structure

#End Region

#Region "Barcode structures."

    ''' <summary>Barcode reading area.</summary>
    Friend Structure SK_DV_OPT_BCR_AREA
        Public rectFrect As RECT
        Public dwEnableBcType As Integer
        Public iCheckDigit As Integer
        Public iOption As Integer
    End Structure

    ''' <summary>Barcode reading settings.</summary>
    Friend Structure SK_DV_OPT_BCR_CONF
        Public iEnable As Integer
        ''' <summary>
        ''' A ByValArray field is marshalled as exactly SizeConst elements. Allocate iReadingArea
        ''' with SKDV_BCR_READING_AREA_MAX (20) elements before marshalling, because the marshaller
        ''' rejects an array whose length does not match.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_BCR_READING_AREA_MAX)>
        Public iReadingArea As Integer()
        Public dwEnableBcType As Integer
        Public CheckDigit As SK_DV_OPT_BCR_CONF_CHECKDIGIT
        Public Option_Renamed As SK_DV_OPT_BCR_CONF_OPTION
    End Structure

    ''' <summary>Barcode check digit settings.</summary>
    Friend Structure SK_DV_OPT_BCR_CONF_CHECKDIGIT
        Public iCode39 As Integer
        Public iItf As Integer
        Public iNw7 As Integer
        ''' <summary>
        ''' The reserved slots keep the structure at its full size. Removing them would shift
        ''' Option_Renamed inside SK_DV_OPT_BCR_CONF.
        ''' </summary>
        Public iReserved1 As Integer
        Public iReserved2 As Integer
        Public iReserved3 As Integer
    End Structure

    ''' <summary>Extended barcode reading settings.</summary>
    Friend Structure SK_DV_OPT_BCR_CONF_EX
        Public iScanningSide As Integer
        Public iColorType As Integer
        Public iAreaNumber As Integer
        ''' <summary>
        ''' Area always holds SKDV_BCR_AREA_MAX (10) entries in the layout, so iAreaNumber can
        ''' describe at most 10 of them. The array must be allocated at that length before
        ''' marshalling.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=SKDV_BCR_AREA_MAX)>
        Public Area As SK_DV_OPT_BCR_AREA()
    End Structure

    ''' <summary>Barcode option settings.</summary>
    Friend Structure SK_DV_OPT_BCR_CONF_OPTION
        Public iUpcA As Integer
        Public iUpcE As Integer
        ''' <summary>
        ''' The reserved slots keep the structure's size fixed in the marshalled layout.
        ''' </summary>
        Public iReserved1 As Integer
        Public iReserved2 As Integer
        Public iReserved3 As Integer
        Public iReserved4 As Integer
    End Structure

#End Region

#Region "Printer structures."

    ''' <summary>Printer settings.</summary>
    Friend Structure SK_DV_OPT_PRN_CONF
        Public iEnable As Integer
        Public iStartPos As Integer
        Public iOrientation As Integer     ' (1:SKDV_PRINT_ORIENT_0 / 2:SKDV_PRINT_ORIENT_180)
        Public iFontSize As Integer
        Public iFontSpace As Integer
        Public iPrintMode As Integer       ' (1:SKDV_PRINT_MODE_AFTER_FEED / 2:SKDV_PRINT_MODE_FEED_AND_PRINT)
    End Structure

#End Region

End Module
