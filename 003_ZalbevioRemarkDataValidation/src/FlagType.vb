''' <summary>
''' Each value is a single bit so flags can be combined; 256 and 512 are skipped.
''' </summary>
Friend Enum FlagType
	None = 0
	Blank = 1
	Mult = 2
	[Error] = 4
	Barcode = 8
	Image = 16
	Ocr = 32
	DatabaseVerification = 64
	Duplicate = 128
	Icr = 1024
	DataValidation = 2048
End Enum
