' Exposes a TimingMarks collection to COM clients and converts between TimingMark and
' OfficeTimingMark wherever values cross between them. Reads build wrappers on demand around the
' stored marks, while writes and adds unwrap incoming objects through their Base property, so the
' collection holds only TimingMark values. Indexes from the client are shifted by BaseOffset, or
' by 1 in Exists, before they reach the underlying list. Marks can also be read and added as
' delimited text.
Imports Zalbevio.Remark.Template
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

<ComClass(OfficeTimingMarks.ClassId, OfficeTimingMarks.InterfaceId, OfficeTimingMarks.EventsId)> _
Public Class OfficeTimingMarks
	Public Const ClassId As String = "dcbd3d78-414d-46fb-abe4-1c041945cdf7"
	Public Const InterfaceId As String = "a6dcb1a9-6144-4b9d-ac2a-71c005926ada"
	Public Const EventsId As String = "a9172a4e-1093-4ae4-b582-7a32edd06a50"
	Private _Base As TimingMarks

	Public Sub New()
		Me.New(New TimingMarks())
	End Sub

	Public Sub New(ByVal timingMarks As TimingMarks)
		_Base = timingMarks
	End Sub

	<ComVisible(False)> _
	Public ReadOnly Property Base As TimingMarks
		Get
			Return _Base
		End Get
	End Property

	''' <summary>
	''' Each get builds a new wrapper, so two reads of the same index return different
	''' OfficeTimingMark objects around the same stored value.
	''' </summary>
	Public Default Property Item(ByVal index As Integer) As OfficeTimingMark
		Get
			index -= BaseOffset
			Return New OfficeTimingMark(_Base(index))
		End Get
		Set(ByVal value As OfficeTimingMark)
			index -= BaseOffset
			_Base(index) = value.Base
		End Set
	End Property

	Public ReadOnly Property Count As Integer
		Get
			Return _Base.Count
		End Get
	End Property

	Public ReadOnly Property Exists(index As Integer) As Boolean
		Get
			index -= 1
			Return _Base.Exists(index)
		End Get
	End Property

	Public Function AsArray() As OfficeTimingMark()
		Dim marks As New List(Of OfficeTimingMark)
		For Each mark As TimingMark In _Base
			marks.Add(New OfficeTimingMark(mark))
		Next

		Return marks.ToArray()
	End Function

	Public Function AsString(Optional ByVal markDelimiter As String = vbTab, Optional ByVal propertyDelimiter As String = ",") As String
		Return _Base.AsString(markDelimiter, propertyDelimiter)
	End Function

	Public Sub AddDelimitedString(ByVal marks As String, Optional ByVal markDelimiter As String = vbTab, Optional ByVal propertyDelimiter As String = ",")
		_Base.Add(marks, markDelimiter, propertyDelimiter)
	End Sub

	''' <summary>
	''' Unwraps all items first, then adds them in a single AddRange call.
	''' </summary>
	Public Sub AddArray(ByRef items() As OfficeTimingMark)
		Dim marks As New List(Of TimingMark)
		For Each mark As OfficeTimingMark In items
			marks.Add(mark.Base)
		Next

		_Base.AddRange(marks)
	End Sub

	''' <summary>
	''' Only the four settable values are given here, while Right and Bottom are read from the
	''' stored mark itself.
	''' </summary>
	Public Sub AddMark(ByVal Left As Short, ByVal Top As Short, ByVal Width As Short, ByVal Height As Short)
		_Base.Add(New TimingMark With {.Height = Height, .Left = Left, .Top = Top, .Width = Width})
	End Sub

	Public Sub Add(ByVal item As OfficeTimingMark)
		_Base.Add(item.Base)
	End Sub

	Public Sub Remove(ByVal index As Integer)
		index -= BaseOffset
		_Base.RemoveAt(index)
	End Sub

	Public Sub RemoveAll()
		_Base.Clear()
	End Sub

End Class
