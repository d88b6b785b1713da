Imports System.Runtime.InteropServices

''' <summary>
''' Wraps one Answer (a choice's value and code) for macros. OfficeAnswers hands these out and
''' takes them back through Base.
''' </summary>
<ComClass(OfficeAnswer.ClassId, OfficeAnswer.InterfaceId, OfficeAnswer.EventsId)>
Public Class OfficeAnswer

    'These  GUIDs provide the COM identity for this class
    'and its COM interfaces. If you change them, existing
    'clients will no longer be able to access the class.
    Public Const ClassId As String = "d8ad33cf-3d7b-4e35-b874-dd3651d3f9a7"
    Public Const InterfaceId As String = "b5bc362e-4e9a-4919-a53c-d5d6b3945c1b"
    Public Const EventsId As String = "4b287d2c-9f72-4215-b6d7-5e58747dd8b4"

    Private _Base As Answer

    ''' <summary>
    ''' COM creates the class through this constructor, starting from a new Answer.
    ''' </summary>
    Public Sub New()
        Me.New(New Answer)
    End Sub

    Public Sub New(ByVal answer As Answer)
        _Base = answer
    End Sub

    <ComVisible(False)>
    Public ReadOnly Property Base As Answer
        Get
            Return _Base
        End Get
    End Property

    Public Property Key As String
        Get
            Return _Base.Key
        End Get
        Set(ByVal value As String)
            ' Once the answer is in a collection, its key is what the collection finds it by.
            If _Base.Answers IsNot Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionCannotUpdateKey)
            _Base.Key = value
        End Set
    End Property

    Public Property Value As String
        Get
            Return _Base.Value
        End Get
        Set(ByVal value As String)
            _Base.Value = value
        End Set
    End Property

    Public Property Code As Double
        Get
            Return _Base.Code
        End Get
        Set(ByVal value As Double)
            _Base.Code = value
        End Set
    End Property

End Class
