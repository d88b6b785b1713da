''' <summary>
''' The main program's error object that a plug-in's SetError receives. RaiseError shows the
''' error, here on the console.
''' </summary>
Public Class HostError
    ''' <summary>0 error, 1 warning, 2 information, 3 question.</summary>
    Public Property Style As Integer
    ''' <summary>Whether errors are kept from the user.</summary>
    Public Property Silent As Boolean

    ''' <summary>The user's answer: the default button (after the three button texts in rest), as a message box left at its default.</summary>
    Public Function RaiseError(number As Integer, errorType As Integer, description As String, source As String, title As String, ParamArray rest As Object()) As Integer
        Console.WriteLine(title & ": " & description & " (" & source & ", #" & number & ")")
        Return If(rest.Length > 3, CInt(rest(3)), 0)
    End Function

    ''' <summary>A warning or message with no source or title.</summary>
    Public Sub RaiseError(number As Integer, errorType As Integer, description As String)
        RaiseError(number, errorType, description, "", "")
    End Sub

    ''' <summary>The main program's message box, on the console.</summary>
    Public Function MsgBoxEx(title As String, message As String, buttons As Integer, Optional icon As Object = Nothing, Optional caption As String = "") As Integer
        Console.WriteLine(title & ": " & message)
        Return 1
    End Function
End Class
