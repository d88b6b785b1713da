' Holds one mark's position and size as 16-bit values, with Right and Bottom derived from them.
' The class is marked serializable, and Copy hands duplication to Utilities.Copy, rethrowing any
' failure unchanged.
Imports System
Imports System.Windows.Forms

<Serializable()>
Public Class TimingMark
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The arguments come in the order top, left, height, width, which is not the order of the
    ''' properties. TimingMarks.Add relies on this order when it builds marks from parsed text.
    ''' </summary>
    Public Sub New(ByVal iTop As Int16, ByVal iLeft As Int16, ByVal iHeight As Int16, ByVal iWidth As Int16)
        _Top = iTop
        _Left = iLeft
        _Height = iHeight
        _Width = iWidth
    End Sub

    Public Property Left As Int16

    Public Property Width As Int16

    Public Property Top As Int16

    Public Property Height As Int16

    Public ReadOnly Property Right As Int16
        Get
            ' Short plus Short stays Short, so a sum above 32767 raises an OverflowException. For
            ' example, Left 30000 plus Width 3000 overflows.
            Return _Left + _Width
        End Get
    End Property

    Public ReadOnly Property Bottom() As Int16
        Get
            Return _Top + _Height
        End Get
    End Property

    Public Function Copy() As TimingMark
        Try
            Return Utilities.Copy(Me)
        Catch
            Throw
        End Try
    End Function
End Class
