' Declares the constants, enumerations, structures and native entry points through which the
' program talks to the reader hardware via OMRAPI.dll. The constants and enums supply the codes,
' bit flags and ranges that the OMR_ functions take or return. The two structures are passed by
' reference so the library can read or fill them. The module holds no state of its own: any device
' state lives behind the library. The function list pairs OMR_OpenDeviceUSB with OMR_CloseDevice.
' Option Strict matters here because several functions return UInteger while most constants are
' Integer, so callers must convert explicitly.
Option Explicit On
Option Strict On

Friend Module Omrapi

' OMRAPI.h
' Definitions and function prototypes for the OMR Reader-Writer Control
'------------------------------------------------------------
' Article
'------------------------------------------------------------
 '-- Local Define --
 Friend Const SR_INITIAL As Integer = &H80000000

 '-- Common --
 Friend Const SR_DISABLE As Integer = 0
 ''' <summary>
 ''' SR_ENABLE and SR_DISABLE are a plain 1/0 switch for the Integer on/off parameters; they are
 ''' unrelated to the bit-flag words further down.
 ''' </summary>
 Friend Const SR_ENABLE As Integer = 1
 ''' <summary>
 ''' Equal to SR_STATUS.SR_ERROR_TERM, because &amp;HFFFFFFFF read as an Integer literal is also -1.
 ''' </summary>
 Friend Const SR_FUNCTION_FAIL As Integer = -1

 '-- Mark sensor --
 Friend Const SR_PAGE_MAX As Integer = 2
 ''' <summary>
 ''' The grid limits give at most 48 × 155 = 7440 mark positions per page, and SR_PAGE_MAX matches
 ''' the two SR_PAGE members (front 0, back 1).
 ''' </summary>
 Friend Const SR_COL_MAX As Integer = 48
 Friend Const SR_ROW_MAX As Integer = 155

 '-- Device --
 Friend Const SR_MODE_AUTO As Integer = 0
 Friend Const SR_MODE_MANUAL As Integer = 1

 ''' <summary>
 ''' Each warning occupies its own bit in bits 16–21, so any subset can be combined with Or and
 ''' tested with And without overlap.
 ''' </summary>
 Friend Const SR_WARN_MARK_SKEW As Integer = &H200000
 Friend Const SR_WARN_LEFT_SKEW As Integer = &H100000
 Friend Const SR_WARN_DF_ERROR As Integer = &H80000
 Friend Const SR_WARN_TM_ERROR As Integer = &H40000
 Friend Const SR_WARN_HOPPER_EMPTY As Integer = &H20000
 Friend Const SR_WARN_AUTO_REJECT As Integer = &H10000
 Friend Const SR_WARN_NONE As Integer = 0
 ''' <summary>
 ''' The Or of the six bits is &amp;H200000 + &amp;H100000 + &amp;H80000 + &amp;H40000 + &amp;H20000
 ''' + &amp;H10000 = &amp;H3F0000.
 ''' </summary>
 Friend Const SR_WARN_ALL As Integer = (SR_WARN_MARK_SKEW Or SR_WARN_LEFT_SKEW _
                                                 Or SR_WARN_DF_ERROR Or SR_WARN_TM_ERROR _
                                                 Or SR_WARN_HOPPER_EMPTY Or SR_WARN_AUTO_REJECT)
 ''' <summary>
 ''' Bit 28 lies outside SR_WARN_ALL (&amp;H3F0000), so this value can never be mistaken for a
 ''' combination of warnings.
 ''' </summary>
 Friend Const SR_WARN_INITIAL As Integer = &H10000000

 Friend Const SR_BUZZER_DISABLE As Integer = 0
 Friend Const SR_BUZZER_MIN As Integer = 1
 Friend Const SR_BUZZER_MAX As Integer = 5
 ''' <summary>
 ''' &amp;H80000000 as an Integer literal is Integer.MinValue (-2147483648). The same value serves
 ''' as the INITIAL marker in SR_INITIAL, SR_SLEEPTIME_INITIAL, SR_READ and SR_THICKNESS, and it
 ''' lies outside every range the module defines.
 ''' </summary>
 Friend Const SR_BUZZER_INITIAL As Integer = &H80000000

 Friend Const SR_ID_LENGTH_MAX As Integer = 20

 ''' <summary>
 ''' Valid sleep and standby times run from 1 to 60, with 0 switching the feature off. For example,
 ''' SR_SLEEPTIME_MIN through SR_SLEEPTIME_MAX covers 1..60, and 61 falls outside both ranges.
 ''' </summary>
 Friend Const SR_SLEEPTIME_INITIAL As Integer = &H80000000
 Friend Const SR_SLEEPTIME_DISABLE As Integer = 0
 Friend Const SR_SLEEPTIME_MIN As Integer = 1
 Friend Const SR_SLEEPTIME_MAX As Integer = 60
 Friend Const SR_STANDBYTIME_DISABLE As Integer = 0
 Friend Const SR_STANDBYTIME_MIN As Integer = 1
 Friend Const SR_STANDBYTIME_MAX As Integer = 60

 Friend Const SR_HOPPER_DOWN As Integer = 0
 Friend Const SR_HOPPER_UP As Integer = 1

 ''' <summary>
 ''' These hex values are simply decimal 16 and 256.
 ''' </summary>
 Friend Const SR_MARK_TYPE_16 As Integer = &H10
 Friend Const SR_MARK_TYPE_256 As Integer = &H100

 ''' <summary>
 ''' Sensor states are single bits of one word, so a caller isolates one with And. For example, a
 ''' word of &amp;H2000200 has both SR_SENSOR_UPPS and SR_SENSOR_MPS set.
 ''' </summary>
 Friend Const SR_SENSOR_OUTPS As Integer = &H20000000
 Friend Const SR_SENSOR_RDPS As Integer = &H10000000    ' SR-6500
 Friend Const SR_SENSOR_INPS As Integer = &H8000000    ' SR-6500
 Friend Const SR_SENSOR_PS0 As Integer = &H4000000
 Friend Const SR_SENSOR_UPPS As Integer = &H2000000
 Friend Const SR_SENSOR_DWPS As Integer = &H1000000
 Friend Const SR_SENSOR_SKS As Integer = &H100000
 Friend Const SR_SENSOR_MAIN_CVR As Integer = &H10000
 Friend Const SR_SENSOR_SPS As Integer = &H400
 Friend Const SR_SENSOR_MPS As Integer = &H200
 Friend Const SR_SENSOR_P2PS As Integer = &H100
 ''' <summary>
 ''' SR_SENSOR_STK_CVR1 and SR_SENSOR_STK_CVR name the same bit, so testing either gives the same
 ''' answer.
 ''' </summary>
 Friend Const SR_SENSOR_STK_CVR1 As Integer = &H1
 Friend Const SR_SENSOR_STK_CVR As Integer = &H1

 ''' <summary>
 ''' The device-info word gives each unit one hex digit: stacker in bits 28–31, printer 24–27,
 ''' barcode 20–23, back 16–19. Each mask isolates a digit and the flag values are compared against
 ''' it. For example, a word of &amp;H11000000 And SR_DEVICE_UNIT_PRINTER_MASK gives &amp;H1000000,
 ''' which equals SR_DEVICE_UNIT_PRINTER.
 ''' </summary>
 Friend Const SR_DEVICE_UNIT_STACKER_MASK As Integer = &HF0000000
 Friend Const SR_DEVICE_UNIT_STACKER As Integer = &H10000000
 Friend Const SR_DEVICE_UNIT_STACKER_ERR As Integer = &H80000000

 Friend Const SR_DEVICE_UNIT_PRINTER_MASK As Integer = &HF000000
 Friend Const SR_DEVICE_UNIT_PRINTER As Integer = &H1000000
 Friend Const SR_DEVICE_UNIT_PRINTER_ERR As Integer = &H8000000

 Friend Const SR_DEVICE_UNIT_BARCODE_MASK As Integer = &HF00000
 Friend Const SR_DEVICE_UNIT_BARCODE_V As Integer = &H100000
 Friend Const SR_DEVICE_UNIT_BARCODE_H As Integer = &H200000
 Friend Const SR_DEVICE_UNIT_BARCODE_ERR As Integer = &H800000

 Friend Const SR_DEVICE_UNIT_BACK_MASK As Integer = &HF0000
 Friend Const SR_DEVICE_UNIT_BACK As Integer = &H10000

 ''' <summary>
 ''' The low byte holds the sensor type in bits 4–7 and the pitch in bits 0–3. The pitch error value
 ''' equals its whole mask, so an all-ones pitch digit is that error.
 ''' </summary>
 Friend Const SR_DEVICE_SENSOR_TYPE_MASK As Integer = &HF0
 Friend Const SR_DEVICE_SENSOR_TYPE_ERR As Integer = &H80

 Friend Const SR_DEVICE_SENSOR_PITCH_MASK As Integer = &HF
 Friend Const SR_DEVICE_SENSOR_PITCH_ERR As Integer = &HF

 '-- Machine name --
 Friend Const SR_MACHINENAME_SR2300 As String = "SR-2300"
 ''' <summary>
 ''' These are plain String constants, while OMR_GetMachineName fills a Byte buffer, so the buffer
 ''' has to be decoded to text before any comparison.
 ''' </summary>
 Friend Const SR_MACHINENAME_SR5500 As String = "SR-5500"
 Friend Const SR_MACHINENAME_SR3500 As String = "SR-3500"
 Friend Const SR_MACHINENAME_SR6000 As String = "SR-6000"
 Friend Const SR_MACHINENAME_SR6500 As String = "SR-6500"
 Friend Const SR_MACHINENAME_SR1800 As String = "SR-1800"

 '-- Print --
 Friend Const SR_PRINT_MODE_AFTER_FEED As Integer = 1
 Friend Const SR_PRINT_MODE_FEED_AND_PRINT As Integer = 2

 ''' <summary>
 ''' Any text stored in one print buffer is bounded by this length.
 ''' </summary>
 Friend Const SR_PRINT_BUFFER_LENGTH_MAX As Integer = 42

 Friend Const SR_PRINT_ANGLE_0 As Integer = 1
 Friend Const SR_PRINT_ANGLE_180 As Integer = 2

 '-- Barcode --
 Friend Const SR_BARCODE_NUMBER_MAX As Integer = 10
 ''' <summary>
 ''' The type codes are one-character Strings, but the barcode option and check-digit functions take
 ''' Char. Under Option Strict a caller has to convert, for example with
 ''' CChar(SR_BARCODE_TYPE_CODE39).
 ''' </summary>
 Friend Const SR_BARCODE_TYPE_UNKNOWN As String = "@"
 Friend Const SR_BARCODE_TYPE_CODE39 As String = "a"
 Friend Const SR_BARCODE_TYPE_ITF As String = "b"
 Friend Const SR_BARCODE_TYPE_NW7 As String = "c"
 Friend Const SR_BARCODE_TYPE_JAN_EAN_UPC As String = "d"
 Friend Const SR_BARCODE_TYPE_CODE128 As String = "e"
 Friend Const SR_BARCODE_TYPE_INDUSTRIAL2OF5 As String = "f"
 Friend Const SR_BARCODE_TYPE_COOP2OF5 As String = "g"
 Friend Const SR_BARCODE_TYPE_CODE93 As String = "h"

 Friend Const SR_BARCODE_READ_INITIAL As Integer = &H80000000
 ''' <summary>
 ''' Read-type flags are one bit per symbology and combine with Or. For example,
 ''' SR_BARCODE_READ_CODE39 Or SR_BARCODE_READ_CODE128 = &amp;H11. The INITIAL value uses only the
 ''' sign bit, so it cannot collide with any combination of the eight flags.
 ''' </summary>
 Friend Const SR_BARCODE_READ_CODE39 As Integer = &H1
 Friend Const SR_BARCODE_READ_ITF As Integer = &H2
 Friend Const SR_BARCODE_READ_NW7 As Integer = &H4
 Friend Const SR_BARCODE_READ_JAN_EAN_UPC As Integer = &H8
 Friend Const SR_BARCODE_READ_CODE128 As Integer = &H10
 Friend Const SR_BARCODE_READ_INDUSTRIAL2OF5 As Integer = &H20
 Friend Const SR_BARCODE_READ_COOP2OF5 As Integer = &H40
 Friend Const SR_BARCODE_READ_CODE93 As Integer = &H80

 '   Optional for OMR_SetBarCodeOption
 Friend Const SR_BARCODE_OPT_INITIAL As Integer = -1
 '   Param 1 : single(master) digit count     Param2 : No code
 Friend Const SR_BARCODE_OPT_PARAM1_MASK As Integer = &HF
 ''' <summary>
 ''' A barcode option word packs two 4-bit fields: parameter 1 in bits 0–3 and parameter 2 in bits
 ''' 4–7. For example, SR_BARCODE_OPT_UPC_13DIGIT Or SR_BARCODE_OPT_UPC_ADD_CODE = &amp;H22, and
 ''' masking that with SR_BARCODE_OPT_PARAM2_MASK recovers &amp;H20.
 ''' </summary>
 Friend Const SR_BARCODE_OPT_UPC_12DIGIT As Integer = &H1
 Friend Const SR_BARCODE_OPT_UPC_13DIGIT As Integer = &H2
 Friend Const SR_BARCODE_OPT_PARAM2_MASK As Integer = &HF0
 Friend Const SR_BARCODE_OPT_UPC_NO_CODE As Integer = &H10
 Friend Const SR_BARCODE_OPT_UPC_ADD_CODE As Integer = &H20

'------------------------------------------------------------
' Enum
'------------------------------------------------------------
 '-- SR_UNIT --
 Friend Enum SR_UNIT
     SR_UNIT_MAIN = 0
     SR_UNIT_FRONT = 1
     SR_UNIT_BACK = 2
     SR_UNIT_BARCODE = 3
     SR_UNIT_PRINTER = 4
     SR_UNIT_STACKER = 5
 End Enum

 '-- SR_PAGE --
 Friend Enum SR_PAGE
     ''' <summary>
     ''' Front and back page numbers start at zero, so they can index two-element per-page arrays
     ''' directly.
     ''' </summary>
     SR_PAGE_FRONT = 0
     SR_PAGE_BACK = 1
 End Enum

 '-- SR_BUZZER --
 Friend Enum SR_BUZZER
     SR_BUZZER_TONE_A = 1
     SR_BUZZER_TONE_B = 2
     SR_BUZZER_TONE_C = 3
 End Enum

 '-- SR_READ --
 Friend Enum SR_READ
     ''' <summary>
     ''' Reading-method codes run from 1 to 6. Zero is not a member.
     ''' </summary>
     SR_READ_FRONT_EDGE = 1
     SR_READ_REAR_EDGE = 2
     SR_READ_DIRECT = 3
     SR_READ_FACOM = 4
     SR_READ_BETWEEN_MARK_NO_SPACE = 5
     SR_READ_BETWEEN_MARK = 6
     SR_READ_INITIAL = &H80000000
 End Enum

 Friend Enum SR_THICKNESS
     SR_THICKNESS_AUTO_DETECT = 0
     ''' <summary>
     ''' Each of the five thickness codes has three names (gram, micron and kg scales) that share
     ''' the values 1..5. A value such as 2 is therefore 84_GPM2, 110_MICRON and 72_KG at once, and
     ''' converting a value back to a name cannot tell which scale was meant.
     ''' </summary>
     SR_THICKNESS_64_GPM2 = SR_THICKNESS_80_MICRON
     SR_THICKNESS_84_GPM2 = SR_THICKNESS_110_MICRON
     SR_THICKNESS_105_GPM2 = SR_THICKNESS_130_MICRON
     SR_THICKNESS_128_GPM2 = SR_THICKNESS_160_MICRON
     SR_THICKNESS_157_GPM2 = SR_THICKNESS_190_MICRON
     SR_THICKNESS_INITIAL = &H80000000
     SR_THICKNESS_80_MICRON = 1
     SR_THICKNESS_110_MICRON = 2
     SR_THICKNESS_130_MICRON = 3
     SR_THICKNESS_160_MICRON = 4
     SR_THICKNESS_190_MICRON = 5
     SR_THICKNESS_55_KG = 1
     SR_THICKNESS_72_KG = 2
     SR_THICKNESS_90_KG = 3
     SR_THICKNESS_110_KG = 4
     SR_THICKNESS_135_KG = 5
 End Enum

 ''' <summary>
 ''' The *_ON_NEXT members (3 and 4) are separate codes from the plain MAIN and SELECT directions (1
 ''' and 2).
 ''' </summary>
 Friend Enum SR_EJECT
     SR_EJECT_MAIN = 1
     SR_EJECT_SELECT = 2
     SR_EJECT_MAIN_ON_NEXT = 3
     SR_EJECT_SELECT_ON_NEXT = 4
 End Enum

 Friend Enum SR_PRINT
     ''' <summary>
     ''' Zero is a named member here, distinct from the three buffer numbers 1..3.
     ''' </summary>
     SR_PRINT_BUFFER_NULL = 0
     SR_PRINT_BUFFER_1 = 1
     SR_PRINT_BUFFER_2 = 2
     SR_PRINT_BUFFER_3 = 3
 End Enum

 Friend Enum SR_STRING
     SR_STRING_NORMAL = 0
     SR_STRING_ENGLISH = 1
     SR_STRING_JAPANESE = 2
 End Enum

 Friend Enum SR_STATUS
     ''' <summary>
     ''' The small codes 0–7 sit apart from every lettered error below, all of which have a nonzero
     ''' upper word.
     ''' </summary>
     SR_SUCCESS = &H0
     SR_UNSUCCESSFUL = &H1
     SR_DISCONNECTED = &H2
     SR_WRONG_PARAMETER = &H3
     SR_MEMORY_ERROR = &H4
     SR_TIMEOUT = &H5
     SR_RECEIVE_NAK = &H6
     SR_WRONG_RESPONSE = &H7

     ''' <summary>
     ''' Within each lettered group the low word counts up from zero, and bits 16–23 are shared by
     ''' the group. For example, A1..A8 run &amp;H10000..&amp;H10007, and every B code carries
     ''' &amp;H02 there while the front and back B sets differ only in the top byte.
     ''' </summary>
     SR_ERROR_STATUS_A1 = &H10000
     SR_ERROR_STATUS_A2 = &H10001
     SR_ERROR_STATUS_A3 = &H10002
     SR_ERROR_STATUS_A4 = &H10003
     SR_ERROR_STATUS_A5 = &H10004
     SR_ERROR_STATUS_A6 = &H10005
     SR_ERROR_STATUS_A7 = &H10006
     SR_ERROR_STATUS_A8 = &H10007
     SR_ERROR_STATUS_B1F = &H1020000
     SR_ERROR_STATUS_B2F = &H1020001
     SR_ERROR_STATUS_B3F = &H1020002
     SR_ERROR_STATUS_B4F = &H1020003
     SR_ERROR_STATUS_B5F = &H1020004
     SR_ERROR_STATUS_B6F = &H1020005
     SR_ERROR_STATUS_B7F = &H1020006
     SR_ERROR_STATUS_B1B = &H2020000
     SR_ERROR_STATUS_B2B = &H2020001
     SR_ERROR_STATUS_B3B = &H2020002
     SR_ERROR_STATUS_B4B = &H2020003
     SR_ERROR_STATUS_B5B = &H2020004
     SR_ERROR_STATUS_B6B = &H2020005
     SR_ERROR_STATUS_B7B = &H2020006
     SR_ERROR_STATUS_C1 = &H3030000
     SR_ERROR_STATUS_C2 = &H3030001
     SR_ERROR_STATUS_C3 = &H3030002
     SR_ERROR_STATUS_C4 = &H3030003
     SR_ERROR_STATUS_C5 = &H3030004
     SR_ERROR_STATUS_C6 = &H3030005
     SR_ERROR_STATUS_C7 = &H3030006
     SR_ERROR_STATUS_D1 = &H4040000
     SR_ERROR_STATUS_D2 = &H4040001
     SR_ERROR_STATUS_D3 = &H4040002
     SR_ERROR_STATUS_D4 = &H4040003
     SR_ERROR_STATUS_D5 = &H4040004
     SR_ERROR_STATUS_D6 = &H4040005

     SR_ERROR_STATUS_E1 = &H5050000
     SR_ERROR_STATUS_E2 = &H5050001
     SR_ERROR_STATUS_E3 = &H5050002
     SR_ERROR_STATUS_E4 = &H5050003
     SR_ERROR_STATUS_E5 = &H5050004
     SR_ERROR_STATUS_E6 = &H5050005

     SR_ERROR_STATUS_F1 = &H1F060000
     SR_ERROR_STATUS_F2 = &H1F060001
     SR_ERROR_STATUS_F3 = &H1F060002
     SR_ERROR_STATUS_F4 = &H1F060003
     SR_ERROR_STATUS_F5 = &H1F060004
     SR_ERROR_STATUS_F6 = &H1F060005
     SR_ERROR_STATUS_F7 = &H1F060006

     SR_ERROR_STATUS_G1 = &H20070000
     ''' <summary>
     ''' G2 differs from G1 in its top byte as well as its low word, so a caller cannot find a group
     ''' by masking the top byte alone.
     ''' </summary>
     SR_ERROR_STATUS_G2 = &H25070001     ''071112

     SR_ERROR_STATUS_H1 = &H30080000
     SR_ERROR_STATUS_H2 = &H30080001
     SR_ERROR_STATUS_H3 = &H30080002
     SR_ERROR_STATUS_H4 = &H30080003

     SR_ERROR_STATUS_I1 = &H35090000
     SR_ERROR_STATUS_I2 = &H35090001
     SR_ERROR_STATUS_I3 = &H35090002

     SR_ERROR_STATUS_P1 = &H42100000
     SR_ERROR_STATUS_P2 = &H43100001
     SR_ERROR_STATUS_P3 = &H44100002
     SR_ERROR_STATUS_P4 = &H45100003

     SR_ERROR_STATUS_Q1 = &H40110000
     SR_ERROR_STATUS_Q2 = &H40110001
     SR_ERROR_STATUS_Q3 = &H40110002
     SR_ERROR_STATUS_Q4 = &H40110003
     SR_ERROR_STATUS_R1 = &H40120000
     SR_ERROR_STATUS_R2 = &H40120001
     SR_ERROR_STATUS_R3 = &H40120002
     ''' <summary>
     ''' R4M, R4F and R4B share their low word (3) and bits 16–23 (&amp;H12), and differ only in the
     ''' top byte (&amp;H40, &amp;H41, &amp;H42). The R5 trio follows the same pattern.
     ''' </summary>
     SR_ERROR_STATUS_R4M = &H40120003
     SR_ERROR_STATUS_R4F = &H41120003
     SR_ERROR_STATUS_R4B = &H42120003
     SR_ERROR_STATUS_R5M = &H40120004
     SR_ERROR_STATUS_R5F = &H41120004
     SR_ERROR_STATUS_R5B = &H42120004
     SR_ERROR_STATUS_S1F = &H41130000
     SR_ERROR_STATUS_S2F = &H41130001
     SR_ERROR_STATUS_S1B = &H42130002
     SR_ERROR_STATUS_S2B = &H42130003
     ''' <summary>
     ''' S3 and S4 reuse the low words of S1B and S2B (2 and 3), and differ from them only in the
     ''' top byte (&amp;H40 instead of &amp;H42).
     ''' </summary>
     SR_ERROR_STATUS_S3 = &H40130002
     SR_ERROR_STATUS_S4 = &H40130003
     SR_ERROR_STATUS_T1 = &H40140000
     SR_ERROR_STATUS_T2 = &H40140001
     SR_ERROR_STATUS_T3 = &H40140002
     SR_ERROR_STATUS_T4 = &H45140003
     SR_ERROR_STATUS_T5 = &H45140004
     SR_ERROR_STATUS_T6 = &H45140005
     ''' <summary>
     ''' As an Integer literal &amp;HFFFFFFFF is -1, the same value as SR_FUNCTION_FAIL.
     ''' </summary>
     SR_ERROR_TERM = &HFFFFFFFF
 End Enum

 '-- SR_BARCODE_CD --
 Friend Enum SR_BARCODE_CD
     ''' <summary>
     ''' SR_BARCODE_CD_ENABLE and SR_BARCODE_CD_MODULO16 share the value 1, so a stored 1 cannot be
     ''' told apart by name.
     ''' </summary>
     SR_BARCODE_CD_INITIAL = &H80000000
     SR_BARCODE_CD_DISABLE = 0
     SR_BARCODE_CD_ENABLE = 1
     SR_BARCODE_CD_MODULO16 = 1
     SR_BARCODE_CD_MODULO11 = 2
     SR_BARCODE_CD_MODULO10WAIT2 = 3
     SR_BARCODE_CD_MODULO10WAIT3 = 4
     SR_BARCODE_CD_7DR = 5
     SR_BARCODE_CD_MODULO11W = 6 ''(for Code)
     SR_BARCODE_CD_RUNES = 7          ''(For Code)
 End Enum

 '-- OMR_MARK --
 Friend Structure OMR_MARK
     ''' <summary>
     ''' VB structures get sequential layout by default, so the three Integers are passed to native
     ''' code as 12 contiguous bytes in this order.
     ''' </summary>
     Friend type As Integer
     Friend rows As Integer
     Friend columns As Integer
 End Structure

 '-- OMR_BARCODE_AREA --
 Friend Structure OMR_BARCODE_AREA
     ''' <summary>
     ''' Two sequential Integers make 8 bytes per element. Passing the first element of an array by
     ''' reference hands the library a pointer to the whole contiguous array.
     ''' </summary>
     Friend unread As Integer
     Friend read As Integer
 End Structure

 '------------------------------------------------------------
 '　Prototype
 '------------------------------------------------------------
 Friend Declare Function OMR_OpenDeviceUSB Lib "OMRAPI.dll" () As UInteger
 ''' <summary>
 ''' Status-style calls such as open, close and last-error return UInteger. Comparing them with
 ''' SR_STATUS members, which are Integer-based, needs an explicit conversion under Option Strict.
 ''' </summary>
 Friend Declare Function OMR_CloseDevice Lib "OMRAPI.dll" () As UInteger
 Friend Declare Function OMR_GetLastError Lib "OMRAPI.dll" () As UInteger
 ''' <summary>
 ''' The message comes back as a native pointer, not a String, so the caller must read the text out
 ''' of native memory, for example with a Marshal.PtrToString method.
 ''' </summary>
 Friend Declare Function OMR_FormatMessage Lib "OMRAPI.dll" (ByVal status As UInteger, ByVal iLanguage As Integer) As IntPtr
 ''' <summary>
 ''' The page argument takes SR_PAGE values (0 or 1), and the result is a single Byte per page.
 ''' </summary>
 Friend Declare Function OMR_GetST Lib "OMRAPI.dll" (ByVal iPage As Integer) As Byte
 Friend Declare Function OMR_SetNumberOfColumnsToRead Lib "OMRAPI.dll" (ByVal iColumns As Integer) As Integer
 Friend Declare Function OMR_GetNumberOfColumnsToRead Lib "OMRAPI.dll" () As Integer
 Friend Declare Function OMR_SetReadingMethod Lib "OMRAPI.dll" (ByVal iControlType As Integer, ByVal iMultipleValue As Integer) As Integer
 ''' <summary>
 ''' Each Get function mirrors its Set counterpart, returning the values through ByRef arguments
 ''' that the library writes into the caller's variables.
 ''' </summary>
 Friend Declare Function OMR_GetReadingMethod Lib "OMRAPI.dll" (ByRef iControlType As Integer, ByRef iMultipleValue As Integer) As Integer
 Friend Declare Function OMR_SetBackSensorUnit Lib "OMRAPI.dll" (ByVal iDirective As Integer) As Integer
 Friend Declare Function OMR_GetBackSensorUnit Lib "OMRAPI.dll" () As Integer
 Friend Declare Function OMR_SetSheetFeedMode Lib "OMRAPI.dll" (ByVal iMode As Integer, ByVal iInsertTime As Integer) As Integer
 Friend Declare Function OMR_GetSheetFeedMode Lib "OMRAPI.dll" (ByRef iMode As Integer, ByRef iInsertTime As Integer) As Integer
 Friend Declare Function OMR_SetSheetThickness Lib "OMRAPI.dll" (ByVal iThickness As Integer) As Integer
 Friend Declare Function OMR_GetSheetThickness Lib "OMRAPI.dll" () As Integer
 ''' <summary>
 ''' The flag word is UInteger while the SR_WARN constants are Integer. Because SR_WARN_ALL
 ''' (&amp;H3F0000) is positive, CUInt(SR_WARN_ALL) converts it without overflow.
 ''' </summary>
 Friend Declare Function OMR_SetWarningError Lib "OMRAPI.dll" (ByVal dwConfigData As UInteger, ByVal iSkewCol As Integer, ByVal iSkewLevel As Integer) As Integer
 Friend Declare Function OMR_GetWarningError Lib "OMRAPI.dll" (ByRef dwConfigData As UInteger, ByRef iSkewCol As Integer, ByRef iSkewLevel As Integer) As Integer

 Friend Declare Function OMR_SetPanelConfig Lib "OMRAPI.dll" (ByVal iPanelEnable As Integer) As Integer
 Friend Declare Function OMR_GetPanelConfig Lib "OMRAPI.dll" () As Integer
 Friend Declare Function OMR_SetBuzzerConfig Lib "OMRAPI.dll" (ByVal iVolume As Integer, ByVal iTone As Integer) As Integer
 Friend Declare Function OMR_GetBuzzerConfig Lib "OMRAPI.dll" (ByRef iVolume As Integer, ByRef iTone As Integer) As Integer
 ''' <summary>
 ''' Passing the first element of a Byte array ByRef hands the library a pointer into that array, so
 ''' the array must be sized from SR_ID_LENGTH_MAX before the call.
 ''' </summary>
 Friend Declare Function OMR_SetID Lib "OMRAPI.dll" (ByRef pID As Byte) As Integer
 Friend Declare Function OMR_GetID Lib "OMRAPI.dll" (ByRef pID As Byte) As Integer
 Friend Declare Function OMR_SetSleepTime Lib "OMRAPI.dll" (ByVal iSleepTime As Integer, ByVal iStandbyTime As Integer) As Integer
 Friend Declare Function OMR_GetSleepTime Lib "OMRAPI.dll" (ByRef iSleepTime As Integer, ByRef iStandbyTime As Integer) As Integer
 Friend Declare Function OMR_Reset Lib "OMRAPI.dll" () As Integer
 Friend Declare Function OMR_FeedSheet Lib "OMRAPI.dll" () As Integer
 Friend Declare Function OMR_MoveHopper Lib "OMRAPI.dll" (ByVal iDirection As Integer) As Integer
 Friend Declare Function OMR_EjectSheet Lib "OMRAPI.dll" (ByVal iDirection As Integer) As Integer
 Friend Declare Function OMR_InitialSetting Lib "OMRAPI.dll" () As Integer

 Friend Declare Function OMR_CancelError Lib "OMRAPI.dll" () As UInteger
 ''' <summary>
 ''' MarkArray follows the same first-element idiom, so the caller owns and sizes the Byte array.
 ''' SR_COL_MAX × SR_ROW_MAX (7440) is the largest grid the constants allow.
 ''' </summary>
 Friend Declare Function OMR_GetMarks Lib "OMRAPI.dll" (ByVal iPage As Integer, ByRef MarkInfo As OMR_MARK, ByRef MarkArray As Byte) As Integer
 Friend Declare Function OMR_GetStatus Lib "OMRAPI.dll" () As UInteger
 Friend Declare Function OMR_GetSensorInfo Lib "OMRAPI.dll" () As UInteger
 ''' <summary>
 ''' Sensor and device info come back as UInteger words to be split with the SR_SENSOR and SR_DEVICE
 ''' masks above.
 ''' </summary>
 Friend Declare Function OMR_GetDeviceInfo Lib "OMRAPI.dll" () As UInteger

 Friend Declare Function OMR_GetMachineName Lib "OMRAPI.dll" (ByRef pResult As Byte) As Integer  ''(Control Firmware for SR-300x, SR-6500)
 ''' <summary>
 ''' The version text is written into a caller-owned Byte buffer passed by its first element.
 ''' </summary>
 Friend Declare Function OMR_GetVersion Lib "OMRAPI.dll" (ByVal iTarget As Integer, ByRef pResult As Byte) As Integer

 Friend Declare Function OMR_SetPrinterUnit Lib "OMRAPI.dll" (ByVal iDirective As Integer) As Integer
 Friend Declare Function OMR_GetPrinterUnit Lib "OMRAPI.dll" () As Integer  ''@0710(Control Firmware for SR-6500)
 Friend Declare Function OMR_SetPrintOrder Lib "OMRAPI.dll" (ByVal iFirst As Integer, ByVal iSecond As Integer, ByVal iThird As Integer) As Integer
 Friend Declare Function OMR_GetPrintOrder Lib "OMRAPI.dll" (ByRef iFirst As Integer, ByRef iSecond As Integer, ByRef iThird As Integer) As Integer
 Friend Declare Function OMR_SetPrintMode Lib "OMRAPI.dll" (ByVal iMode As Integer) As Integer
 Friend Declare Function OMR_GetPrintMode Lib "OMRAPI.dll" (ByRef piMode As Integer) As Integer  ''@0310(Control Firmware for SR-6500)
 Friend Declare Function OMR_SetPrintPosition Lib "OMRAPI.dll" (ByVal iPosition As UInteger) As Integer
 Friend Declare Function OMR_GetPrintPosition Lib "OMRAPI.dll" (ByRef iPosition As Integer) As UInteger
 Friend Declare Function OMR_SetPrintAngle Lib "OMRAPI.dll" (ByVal dwAngle As UInteger) As Integer
 Friend Declare Function OMR_GetPrintAngle Lib "OMRAPI.dll" (ByRef dwAngle As UInteger) As UInteger
 Friend Declare Function OMR_SetPrintFontSize Lib "OMRAPI.dll" (ByVal iSize As Integer) As Integer
 Friend Declare Function OMR_GetPrintFontSize Lib "OMRAPI.dll" (ByRef iSize As Integer) As Integer
 Friend Declare Function OMR_SetPrintFontPitch Lib "OMRAPI.dll" (ByVal iPitch As Integer) As Integer
 Friend Declare Function OMR_GetPrintFontPitch Lib "OMRAPI.dll" (ByRef iPitch As Integer) As Integer
 ''' <summary>
 ''' A Declare without Ansi, Unicode or Auto marshals strings as ANSI, so the print text crosses to
 ''' native code as single-byte characters.
 ''' </summary>
 Friend Declare Function OMR_SetPrintString Lib "OMRAPI.dll" (ByVal iBufDirec As Integer, ByRef pString As String) As Integer
 Friend Declare Function OMR_GetPrintString Lib "OMRAPI.dll" (ByVal iBufDirec As Integer, ByRef pString As String) As Integer
 Friend Declare Function OMR_GetBarcodeInfo Lib "OMRAPI.dll" (ByRef piReadCount As Integer, ByRef piSettingCount As Integer) As Integer
 ''' <summary>
 ''' The type code, the data length and the barcode bytes all come back through ByRef arguments.
 ''' pBarcode is a caller-owned Byte array passed by its first element.
 ''' </summary>
 Friend Declare Function OMR_GetBarcodeData Lib "OMRAPI.dll" (ByVal iIndex As Integer, ByRef pBcType As Byte, ByRef piDataLen As Integer, ByRef pBarcode As Byte) As Integer

 Friend Declare Function OMR_SetBarcodeReaderUnit Lib "OMRAPI.dll" (ByVal iDirective As Integer) As Integer  ''@0710(Control Firmware for SR-6500)
 Friend Declare Function OMR_GetBarcodeReaderUnit Lib "OMRAPI.dll" () As Integer
 ''' <summary>
 ''' The area argument is the first element of an OMR_BARCODE_AREA array, so the elements that
 ''' follow it in the array are reachable from the pointer the library receives.
 ''' </summary>
 Friend Declare Function OMR_SetBarCodeArea Lib "OMRAPI.dll" (ByRef pAreaArray As OMR_BARCODE_AREA) As Integer  ''@0710(Control Firmware for SR-6500)
 Friend Declare Function OMR_GetBarCodeArea Lib "OMRAPI.dll" (ByRef pAreaArray As OMR_BARCODE_AREA) As Integer
 ''' <summary>
 ''' The UInteger read type is built from the SR_BARCODE_READ flags, which are positive Integers, so
 ''' CUInt on their Or (for example &amp;H11) converts directly.
 ''' </summary>
 Friend Declare Function OMR_SetBarCodeReadType Lib "OMRAPI.dll" (ByVal dwReadType As UInteger) As Integer
 Friend Declare Function OMR_GetBarCodeReadType Lib "OMRAPI.dll" (ByRef pdwReadType As UInteger) As Integer
 ''' <summary>
 ''' Under the default ANSI marshaling a Char argument travels as a single byte. The barcode type
 ''' letters must be converted from their String constants first.
 ''' </summary>
 Friend Declare Function OMR_SetBarCodeCheckDigit Lib "OMRAPI.dll" (ByVal cBcType As Char, ByVal iCdType As Integer) As Integer
 Friend Declare Function OMR_GetBarCodeCheckDigit Lib "OMRAPI.dll" (ByVal cBcType As Char, ByRef iCdType As Integer) As Integer
 Friend Declare Function OMR_SetBarCodeOption Lib "OMRAPI.dll" (ByVal cBcType As Char, ByVal dwOption As UInteger) As Integer
 Friend Declare Function OMR_GetBarCodeOption Lib "OMRAPI.dll" (ByVal cBcType As Char, ByRef dwOption As UInteger) As Integer

 End Module
