#Region " Imports "

' System.Object
' System.Int32

#End Region

#Region " AnswerData "

''' <summary>
''' Contains report information for one response option to a multiple 
''' choice question.
''' </summary>
Public Class AnswerData

	#Region " Auto-Implemented Properties "

	''' <summary>
	''' Gets/sets the response text associated with this instance.
	''' </summary>
	Public Property Response() As String

	''' <summary>
	''' Gets/sets the value associated with this instance.
	''' </summary>
	Public Property Value() As Double

	''' <summary>
	''' Gets/sets the frequency associated with this instance.
	''' </summary>
	Public Property Frequency() As Integer

	''' <summary>
	''' Gets/sets the percentile associated with this instance.
	''' </summary>
	Public Property Percentile() As Double

	''' <summary>
	''' Gets/sets the point biserial associated with this instance.
	''' </summary>
	Public Property PointBiserial() As Double

	''' <summary>
	''' Gets/sets whether this option is associated with a key answer.
	''' </summary>
	Public Property IsNA() As Boolean
#End Region

	#Region " New "

	''' <summary>
	''' Constructor for objects of this class.
	''' </summary>
	''' <param name="sResponse">The response text.</param>
	''' <param name="dValue">The scored value of the response.</param>
	''' <param name="iFrequency">The number of times this response 
	''' appeared in the data.</param>
	''' <param name="dPercent">The percentile for this response.</param>
	''' <param name="dBiserial">The point biserial for this response.</param>
	Public Sub New(ByVal sResponse As String, ByVal dValue As Decimal, ByVal iFrequency As Integer, ByVal dPercent As Double, ByVal dBiserial As Double)
		MyBase.New()

		' IsNA is not set by the constructor, so every new instance starts with IsNA False
		' until a caller assigns it.
		Me.Response = sResponse
		' The Decimal argument is widened to Double here, so values with more than about 15
		' significant digits are rounded.
		Me.Value = dValue
		' No range checks are made; frequency, percentile and biserial are stored exactly as
		' passed.
		Me.Frequency = iFrequency
		Me.Percentile = dPercent
		Me.PointBiserial = dBiserial
	End Sub

	#End Region

End Class

#End Region
