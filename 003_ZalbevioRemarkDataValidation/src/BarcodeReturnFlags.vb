''' <summary>
''' The flag bits the recognition engine stores with each read value. They are the same bits as
''' FlagType, so a flag keyword's mask compares directly with a stored flags value.
''' </summary>
Friend Enum BarcodeReturnFlags
	FLAG_NONE = 0
	FLAG_BLANK = 1
	FLAG_MULT = 2
	FLAG_ERROR = 4
	FLAG_BARCODE = 8
	FLAG_IMAGE = 16
	FLAG_OCR = 32
	FLAG_DATABASE = 64
	FLAG_DUPLICATE = 128
	FLAG_ICR = 1024
	FLAG_VALIDATION = 2048
End Enum
