' Exposes a single timing mark to COM clients by wrapping a TimingMark and forwarding every
' property read and write to it, so the wrapper holds no state beyond that reference. Callers
' either let COM create a fresh mark or hand in an existing one, and Copy returns a wrapper around
' a separate copy of the wrapped mark.
Imports Zalbevio.Remark.Template
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes


<ComClass(OfficeTimingMark.ClassId, OfficeTimingMark.InterfaceId, OfficeTimingMark.EventsId)> _
Public Class OfficeTimingMark

	Public Const ClassId As String = "99815908-ca43-4af7-a15a-c40ce3c92334"
	Public Const InterfaceId As String = "a15314d1-8ecb-41c5-8501-bf74f7619e30"
	Public Const EventsId As String = "6fac2923-1be5-44a0-aaa0-914369595406"
	Private _Base As TimingMark

	''' <summary>
	''' A parameterless constructor lets COM clients create the object, and it starts from a new
	''' TimingMark.
	''' </summary>
	Public Sub New()
		Me.New(New TimingMark)
	End Sub

	Public Sub New(ByVal timingMark As TimingMark)
		_Base = timingMark
	End Sub


	''' <summary>
	''' Hidden from COM so that only .NET code, such as the collection wrapper, can reach the
	''' wrapped mark.
	''' </summary>
	<ComVisible(False)> _
	Public ReadOnly Property Base() As TimingMark
		Get
			Return _Base
		End Get
	End Property
	Public Property Left() As Short
		Get
			Return _Base.Left
		End Get
		Set(value As Short)
			_Base.Left = value
		End Set
	End Property
	Public Property Width() As Short
		Get
			Return _Base.Width
		End Get
		Set(value As Short)
			_Base.Width = value
		End Set
	End Property
	Public Property Top() As Short
		Get
			Return _Base.Top
		End Get
		Set(value As Short)
			_Base.Top = value
		End Set
	End Property
	Public Property Height() As Short
		Get
			Return _Base.Height
		End Get
		Set(value As Short)
			_Base.Height = value
		End Set
	End Property
	Public ReadOnly Property Right As Short
		Get
			Return _Base.Right
		End Get
	End Property

	Public ReadOnly Property Bottom As Short
		Get
			Return _Base.Bottom
		End Get
	End Property

	Public Function Copy() As OfficeTimingMark
		Return New OfficeTimingMark(_Base.Copy())
	End Function

End Class
