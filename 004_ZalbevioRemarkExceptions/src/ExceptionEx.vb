''' <summary>
''' One page of the exception dialog: the exception's message with the place (class, method, file,
''' line and column) of one frame of its stack.
''' </summary>
Public Class ExceptionEx

   Private ReadOnly _Exception As Exception

   Public Sub New(ByVal ex As Exception)
      _Exception = ex
   End Sub

   Public ReadOnly Property Message As String
      Get
         Return _Exception.Message
      End Get
   End Property

   Public Property FileName As String
   Public Property ClassName As String
   Public Property Method As String
   Public Property LineNumber As Integer
   Public Property Column As Integer
   ''' <summary>
   ''' True for a frame with no source file, which the IDE can't open.
   ''' </summary>
   Public Property IsInternal As Boolean

   ''' <summary>
   ''' With details, the labelled source, method and line (when known) of the frame, as the support
   ''' report lists them; without, the message.
   ''' </summary>
   Public Overloads Function ToString(ByVal bDetails As Boolean) As String
      If Not bDetails Then Return Message
      Dim builder As New System.Text.StringBuilder
      builder.AppendLine(My.Resources.LabelSource & ": " & ClassName)
      builder.Append(My.Resources.LabelMethod & ": " & Method)
      If LineNumber > 0 Then builder.AppendLine().Append(My.Resources.LabelLine & ": " & LineNumber)
      Return builder.ToString()
   End Function

   Public Overrides Function ToString() As String
      Return ToString(False)
   End Function

End Class
