' Holds helpers shared by the COM wrappers. IsIdNumeric decides whether an id passed as Object is
' treated as a one-based position or as a key.
Imports Open.Disposable
Imports Zalbevio.Remark.Template
Imports Open.Collections

Module [Shared]
	Public Const BaseOffset As Integer = 1

	Public Structure rooReadPoint
		Public x As Short
		Public y As Short
	End Structure

	Public Structure rooReadMark
		Public TopLeft As rooReadPoint
		Public BottomRight As rooReadPoint
		Public Height As Short
		Public Width As Short
		Public PercentFilled As Short
		Public IsGrouped As Boolean
		Public LargeMark As Short
		Public NumFilledPixels As Short
		Public Group As Short
		Public Normal As Boolean
	End Structure

	Public Function IsIdNumeric(ByVal id As Object) As Boolean
		' Strings return False even when they hold a number, so "5" stays a key while 5 or 5.0 is
		' a position.
		If VarType(id) <> VariantType.String Then
			Return IsNumeric(id)
		End If

		Return False
	End Function
End Module
