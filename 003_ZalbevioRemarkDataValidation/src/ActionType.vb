''' <summary>
''' Values run from zero, so None is the default of an unset action.
''' </summary>
Friend Enum ActionType
	None
	SetFlags
	ClearFlags
	SetData
End Enum
