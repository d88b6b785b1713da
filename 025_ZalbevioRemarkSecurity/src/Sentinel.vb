''' <summary>
''' Checks for a hardware license key by challenge and response. A table of fifty hex query strings
''' and their expected hex responses is loaded. Each query is sent to the key through an UltraPro
''' object, and the returned bytes, written out as hex, must match the expected string. The key must
''' first be initialized, set to a standalone contact server and have a license obtained. Afterward
''' the license is released and the object cleaned up. Any nonzero status or any mismatch yields
''' False.
''' </summary>
Module Sentinel

	''' <summary>
	''' Number of query/response pairs; the arrays use this as their upper bound, so they span
	''' indexes 0 to 50 while the loop reads 0 to 49.
	''' </summary>
	Private Const SP_NUM_OF_QR As Short = 50

	''' <summary>
	''' Hex query strings; each pair of characters becomes one byte sent to the key.
	''' </summary>
	Dim QUERY_SP_BASIC_SHORTLICENSE(SP_NUM_OF_QR) As String
	''' <summary>
	''' Expected hex responses, paired with queries by index; the comparison ignores letter case.
	''' </summary>
	Dim RESPONSE_SP_BASIC_SHORTLICENSE(SP_NUM_OF_QR) As String

	''' <summary>
	''' Refills both tables on every call, and SentinelUltraProProtect calls it before its loop
	''' reads them.
	''' </summary>
	Private Sub Initialize_SP_BASIC_SHORTLICENSE()
		' In SP mode, there could be 50 queries 
		' Initialize the queries for the sample.
		QUERY_SP_BASIC_SHORTLICENSE(0) = "320B5B14"
		QUERY_SP_BASIC_SHORTLICENSE(1) = "7B2D2278"
		QUERY_SP_BASIC_SHORTLICENSE(2) = "44110473"
		QUERY_SP_BASIC_SHORTLICENSE(3) = "3D715726"
		QUERY_SP_BASIC_SHORTLICENSE(4) = "557A0112"
		QUERY_SP_BASIC_SHORTLICENSE(5) = "50382A74"
		QUERY_SP_BASIC_SHORTLICENSE(6) = "6773195E"
		QUERY_SP_BASIC_SHORTLICENSE(7) = "5C77513C"
		QUERY_SP_BASIC_SHORTLICENSE(8) = "51377A6F"
		QUERY_SP_BASIC_SHORTLICENSE(9) = "56630272"
		QUERY_SP_BASIC_SHORTLICENSE(10) = "631D4F54"
		QUERY_SP_BASIC_SHORTLICENSE(11) = "4F5E3958"
		QUERY_SP_BASIC_SHORTLICENSE(12) = "2C2D3713"
		QUERY_SP_BASIC_SHORTLICENSE(13) = "2B292511"
		QUERY_SP_BASIC_SHORTLICENSE(14) = "400C6065"
		QUERY_SP_BASIC_SHORTLICENSE(15) = "75761C14"
		QUERY_SP_BASIC_SHORTLICENSE(16) = "2C155C28"
		QUERY_SP_BASIC_SHORTLICENSE(17) = "6448752C"
		QUERY_SP_BASIC_SHORTLICENSE(18) = "53414965"
		QUERY_SP_BASIC_SHORTLICENSE(19) = "4D6B503E"
		QUERY_SP_BASIC_SHORTLICENSE(20) = "1B516241"
		QUERY_SP_BASIC_SHORTLICENSE(21) = "72142D3E"
		QUERY_SP_BASIC_SHORTLICENSE(22) = "3B203B21"
		QUERY_SP_BASIC_SHORTLICENSE(23) = "52505A1A"
		QUERY_SP_BASIC_SHORTLICENSE(24) = "67191A47"
		QUERY_SP_BASIC_SHORTLICENSE(25) = "273D1F1A"
		QUERY_SP_BASIC_SHORTLICENSE(26) = "47351E00"
		QUERY_SP_BASIC_SHORTLICENSE(27) = "1911230F"
		QUERY_SP_BASIC_SHORTLICENSE(28) = "40405A68"
		QUERY_SP_BASIC_SHORTLICENSE(29) = "4E690313"
		QUERY_SP_BASIC_SHORTLICENSE(30) = "5B7C5F3F"
		QUERY_SP_BASIC_SHORTLICENSE(31) = "6E136E09"
		QUERY_SP_BASIC_SHORTLICENSE(32) = "74136D22"
		QUERY_SP_BASIC_SHORTLICENSE(33) = "2C36020D"
		QUERY_SP_BASIC_SHORTLICENSE(34) = "4D270A36"
		QUERY_SP_BASIC_SHORTLICENSE(35) = "121A7262"
		QUERY_SP_BASIC_SHORTLICENSE(36) = "25082478"
		QUERY_SP_BASIC_SHORTLICENSE(37) = "72494503"
		QUERY_SP_BASIC_SHORTLICENSE(38) = "3E197E6B"
		QUERY_SP_BASIC_SHORTLICENSE(39) = "3B7D1566"
		QUERY_SP_BASIC_SHORTLICENSE(40) = "5577221D"
		QUERY_SP_BASIC_SHORTLICENSE(41) = "727A3E76"
		QUERY_SP_BASIC_SHORTLICENSE(42) = "090A364B"
		QUERY_SP_BASIC_SHORTLICENSE(43) = "44337137"
		QUERY_SP_BASIC_SHORTLICENSE(44) = "0D4C045A"
		QUERY_SP_BASIC_SHORTLICENSE(45) = "013C0E52"
		QUERY_SP_BASIC_SHORTLICENSE(46) = "450B7B77"
		QUERY_SP_BASIC_SHORTLICENSE(47) = "5405495F"
		QUERY_SP_BASIC_SHORTLICENSE(48) = "470F2B08"
		QUERY_SP_BASIC_SHORTLICENSE(49) = "0B487006"

		' Initialize the expected responses for the sample.
		RESPONSE_SP_BASIC_SHORTLICENSE(0) = "06BC85F3"
		RESPONSE_SP_BASIC_SHORTLICENSE(1) = "A6159724"
		RESPONSE_SP_BASIC_SHORTLICENSE(2) = "F7FED740"
		RESPONSE_SP_BASIC_SHORTLICENSE(3) = "6F887767"
		RESPONSE_SP_BASIC_SHORTLICENSE(4) = "0CE8F2B1"
		RESPONSE_SP_BASIC_SHORTLICENSE(5) = "8CE4081B"
		RESPONSE_SP_BASIC_SHORTLICENSE(6) = "78D3E48E"
		RESPONSE_SP_BASIC_SHORTLICENSE(7) = "3A9D4A1D"
		RESPONSE_SP_BASIC_SHORTLICENSE(8) = "913C744D"
		RESPONSE_SP_BASIC_SHORTLICENSE(9) = "81DC1800"
		RESPONSE_SP_BASIC_SHORTLICENSE(10) = "55B77F07"
		RESPONSE_SP_BASIC_SHORTLICENSE(11) = "1ABB0938"
		RESPONSE_SP_BASIC_SHORTLICENSE(12) = "6B1EAEDE"
		RESPONSE_SP_BASIC_SHORTLICENSE(13) = "4A98BFB9"
		RESPONSE_SP_BASIC_SHORTLICENSE(14) = "84EEA2AC"
		RESPONSE_SP_BASIC_SHORTLICENSE(15) = "4909EEAE"
		RESPONSE_SP_BASIC_SHORTLICENSE(16) = "A7AABCBC"
		RESPONSE_SP_BASIC_SHORTLICENSE(17) = "02DFCA2C"
		RESPONSE_SP_BASIC_SHORTLICENSE(18) = "62BA9E46"
		RESPONSE_SP_BASIC_SHORTLICENSE(19) = "DAF90A3C"
		RESPONSE_SP_BASIC_SHORTLICENSE(20) = "A7A32BE6"
		RESPONSE_SP_BASIC_SHORTLICENSE(21) = "49AB23E5"
		RESPONSE_SP_BASIC_SHORTLICENSE(22) = "1C284239"
		RESPONSE_SP_BASIC_SHORTLICENSE(23) = "6F7C57D5"
		RESPONSE_SP_BASIC_SHORTLICENSE(24) = "94957A22"
		RESPONSE_SP_BASIC_SHORTLICENSE(25) = "9C81D4D4"
		RESPONSE_SP_BASIC_SHORTLICENSE(26) = "8DFCC7BD"
		RESPONSE_SP_BASIC_SHORTLICENSE(27) = "A7E6F295"
		RESPONSE_SP_BASIC_SHORTLICENSE(28) = "D143A9F5"
		RESPONSE_SP_BASIC_SHORTLICENSE(29) = "932E7360"
		RESPONSE_SP_BASIC_SHORTLICENSE(30) = "C338B078"
		RESPONSE_SP_BASIC_SHORTLICENSE(31) = "8AD26BAF"
		RESPONSE_SP_BASIC_SHORTLICENSE(32) = "4AFABAC0"
		RESPONSE_SP_BASIC_SHORTLICENSE(33) = "F3FC9898"
		RESPONSE_SP_BASIC_SHORTLICENSE(34) = "33ABCB87"
		RESPONSE_SP_BASIC_SHORTLICENSE(35) = "825695B4"
		RESPONSE_SP_BASIC_SHORTLICENSE(36) = "C89A9502"
		RESPONSE_SP_BASIC_SHORTLICENSE(37) = "77D3C8B4"
		RESPONSE_SP_BASIC_SHORTLICENSE(38) = "ED692AE7"
		RESPONSE_SP_BASIC_SHORTLICENSE(39) = "E023FAB4"
		RESPONSE_SP_BASIC_SHORTLICENSE(40) = "38E0D30A"
		RESPONSE_SP_BASIC_SHORTLICENSE(41) = "C72CD22F"
		RESPONSE_SP_BASIC_SHORTLICENSE(42) = "137B8484"
		RESPONSE_SP_BASIC_SHORTLICENSE(43) = "CB11F083"
		RESPONSE_SP_BASIC_SHORTLICENSE(44) = "8CC7FBF4"
		RESPONSE_SP_BASIC_SHORTLICENSE(45) = "6F7A1026"
		RESPONSE_SP_BASIC_SHORTLICENSE(46) = "29073E83"
		RESPONSE_SP_BASIC_SHORTLICENSE(47) = "93DBE3DC"
		RESPONSE_SP_BASIC_SHORTLICENSE(48) = "E0FC9E4C"
		RESPONSE_SP_BASIC_SHORTLICENSE(49) = "3A97BBB1"
	End Sub

	''' <summary>
	''' Returns True only when all fifty queries get a zero status and a response equal to their
	''' table entry.
	''' </summary>
	Friend Function SentinelUltraProProtect() As Boolean
		' Default result, so every early exit or failed status returns False.
		SentinelUltraProProtect = False
		'--- Simple UltraPro Function
		Dim query(0 To 55) As Byte
		Dim lResponse(0 To 55) As Byte
		Dim l As Integer
		Dim s As Short
		Dim h As Short
		Dim d As Short
		Dim QueryGood As Boolean

		' Basic Shortlicense in SP Mode.
		Initialize_SP_BASIC_SHORTLICENSE()


		Dim ntl As Long
		Dim sRtn As String
		Dim nLen As Integer
		Dim ret As Integer
		Dim nQR As Integer
		Dim lTemp As String

		' Using disposes the object when the block ends, after SFNTsntlCleanup has run.
		Using o As New UltraPro
			ret = o.SFNTsntlInitialize()

			' Each step runs only if the previous one returned zero; a nonzero status skips
			' straight to cleanup.
			If (ret = 0) Then
				ret = o.SFNTsntlSetContactServer("SP_STANDALONE_MODE")

				If (ret = 0) Then
					ret = o.SFNTsntlGetLicense(-15967, 26228, 0)

					If (ret = 0) Then
						'--- Simple UltraPro example direction
						'--- Use the Sentinel UltraPro(SP standalone mode) to check the authorization code.
						'--- In this sample, the SentinelUltraProProtect case does not have many functions,
						'--- we will provide the example of SentinelUltraProProtect on checking the autorization code.
						'--- Simple Ultrapro example in SP mode.
						'--- It's suggested that the developers code and verify the Authorization Code on the target machine after it is generated by UPC.

						QueryGood = True
						' Start at the first entry; QueryGood stays True unless a query fails or
						' mismatches.
						nQR = 0
						Do
							sRtn = vbNullString
							nLen = 0
							' Walks the hex string two characters at a time; for an 8-character
							' entry l takes 1, 3, 5, 7 and fills query(0) to query(3).
							For l = 1 To Len(QUERY_SP_BASIC_SHORTLICENSE(nQR)) - 1 Step 2
								nLen = nLen + 1
								' InStr is 1-based, so subtracting 1 gives a nibble from 0 to 15;
								' the lookup holds uppercase letters only, so entries must use
								' uppercase hex.
								s = InStr("0123456789ABCDEF", Mid(QUERY_SP_BASIC_SHORTLICENSE(nQR), l, 1)) - 1
								h = InStr("0123456789ABCDEF", Mid(QUERY_SP_BASIC_SHORTLICENSE(nQR), l + 1, 1)) - 1
								' High nibble times 16 plus low nibble, e.g. characters A and 7
								' give 10*16+7 = 167.
								query(nLen - 1) = s * 16 + h
							Next
							' Byte count is half the character count, so 8 characters give d = 4;
							' the same d bounds the response bytes read below.
							d = Len(QUERY_SP_BASIC_SHORTLICENSE(nQR)) / 2
							' A nonzero status ends the loop with QueryGood set to False.
							ret = o.SFNTsntlQueryLicenseSimple(&H70008, query, lResponse, ntl, d)

							If (ret <> 0) Then
								QueryGood = False
								Exit Do
							End If

							Dim sb As New System.Text.StringBuilder(sRtn)
							For l = 0 To d - 1
								' Hex drops leading zeros, so a byte of 7 gives "7", which is
								' padded to "07" to keep two characters per byte as in the table.
								lTemp = Hex(lResponse(l))
								If Len(lTemp) = 1 Then
									sb.Append("0")
								End If
								sb.Append(lTemp)
							Next

							sRtn = sb.ToString()

							' StrComp returns 0 for equal strings and nonzero otherwise, which If
							' treats as True; vbTextCompare makes letter case irrelevant.
							If StrComp(RESPONSE_SP_BASIC_SHORTLICENSE(nQR), sRtn, vbTextCompare) Then
								QueryGood = False
								Exit Do
							End If
							' The loop stops after index 49, so all fifty pairs are checked when
							' none fails.
							nQR = nQR + 1
						Loop Until nQR > SP_NUM_OF_QR - 1

						' Reached only after the license was obtained, whether the loop passed or
						' failed; the result comes from QueryGood.
						ret = o.SFNTsntlReleaseLicense(0, 0)
						' release the license
						SentinelUltraProProtect = QueryGood
					End If
				End If
			End If
			' Runs whenever the object was created, even if initialization or the license request
			' failed.
			ret = o.SFNTsntlCleanup()

		End Using

	End Function

End Module
