Imports System

''' <summary>
''' An exception that signifies a database failure due to an operation taken by the DbContext object
''' </summary>
''' <history>
''' </history>
Public Class RemarkDatabaseException

    Inherits ApplicationException

    ''' <summary>
    ''' Constructs an instance of the RemarkDatabaseException object
    ''' </summary>
    ''' <history>
    ''' </history>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Construct an instance of the RemarkDatabaseException object
    ''' </summary>
    ''' <param name="message">Contains the message for this exception</param>
    ''' <history>
    ''' </history>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Constructs an instance of the RemarkDatabaseException object with an inner exception
    ''' </summary>
    ''' <param name="message">Contains the message for this exception</param>
    ''' <param name="innerException">Contains an inner exception object that caused this exception</param>
    ''' <history>
    ''' </history>
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.new(message, innerException)
    End Sub

End Class
