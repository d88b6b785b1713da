''' <summary>
''' Values run 0 to 3 in declared order, so reordering renumbers every member.
''' </summary>
Friend Enum ActionColumn
	Action
	Question
	Value
	[And]
End Enum
