' Shows a modal exception dialog and records the exception in the Windows event log. The
' constructor first picks an event log source from the product name, then bundles the assembly
' information and license values into a ConsumerDetails. Display turns the exception into one
' ExceptionEx per stack frame and hands that list and the ConsumerDetails to ExceptionDialogBox.
' It applies the optional Font, waits for the dialog to close and then logs the exception. Every
' log write uses the source chosen at construction.
Imports System.Diagnostics
Imports System.Text
Imports System.Reflection
Imports System.Security
Imports System.Windows.Forms

Public Class Handler

#Region " Declarations "

   ''' <summary>
   ''' Backing field that Display passes straight to the dialog; it is set once, in the constructor.
   ''' </summary>
   Private _Application As ConsumerDetails
   Private Property Application() As ConsumerDetails
      Get
         Return _Application
      End Get
      Set(ByVal value As ConsumerDetails)
         _Application = value
      End Set
   End Property

   Private Const ApplicationEventLogName As String = "Application"
   Private Const ExceptionTypeErrorImageKey As String = "Error"
   Private Const ExceptionTypeWarningImageKey As String = "Warning"
   Private Const ExceptionTypeInfoImageKey As String = "Information"
   ''' <summary>
   ''' These three keywords match the placeholders in both message templates below, so renaming one
   ''' means editing the templates too.
   ''' </summary>
   Private Const KeywordModuleName As String = "<MODULENAME>"
   Private Const KeywordMethodName As String = "<METHODNAME>"
   Private Const KeywordLineNumber As String = "<LINENUMBER>"
   Private Const DefaultExceptionMessage As String _
      = "The details of where this error occurred are as follows:" & vbCrLf & vbCrLf & _
      "Source: <MODULENAME>" & vbCrLf & _
      "Method: <METHODNAME>" & vbCrLf & _
      "Line: <LINENUMBER>"

   Private Const DefaultExceptionMessageWithoutLineDetails As String _
               = "The details of where this error occurred are as follows:" & vbCrLf & vbCrLf & _
               "Source: <MODULENAME>" & vbCrLf & _
               "Method: <METHODNAME>"


   Public Event Button2Click()
   Public Event Button3Click()
   ''' <summary>
   ''' Left as Nothing, the dialog keeps its own default font.
   ''' </summary>
   Public Property Font() As System.Drawing.Font = Nothing

   Private _EventLogSource As String
   Private ReadOnly Property EventLogSource() As String
      Get
         Return _EventLogSource
      End Get
   End Property

#End Region

#Region " Constructors "

   ''' <summary>
   ''' AssemblyInfo is dereferenced before the guarded source setup runs, so passing Nothing throws
   ''' here.
   ''' </summary>
   Public Sub New(ByVal AssemblyInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo, ByVal SerialNumber As String, ByVal AuthenticationCode As String)
      CreateEventLogSource(AssemblyInfo.ProductName)
      Application = New ConsumerDetails() With {.AssemblyInfo = AssemblyInfo, .SoftwareLicense = New SoftwareLicense() With {.SerialNumber = SerialNumber, .AuthenticationCode = AuthenticationCode}}
   End Sub

#End Region

#Region " Private Methods "

   Private Sub CreateEventLogSource(ByVal productName As String)
      Try
         ' Remove all non-alphanumeric characters
         _EventLogSource = System.Text.RegularExpressions.Regex.Replace(productName, "[^A-Za-z0-9\s]+", String.Empty)
         If Not EventLog.SourceExists(_EventLogSource) Then
            EventLog.CreateEventSource(_EventLogSource, ApplicationEventLogName)
         End If
      Catch ex As Exception
         ' If the lookup or registration throws, entries are written under the log's own name as
         ' the source.
         _EventLogSource = ApplicationEventLogName
      End Try
   End Sub

#End Region

#Region " Public Methods "

   ''' <summary>
   ''' Displays the managed exception dialog
   ''' </summary>
   Public Sub Display(ByVal ex As Exception)
      ' Passing Nothing shows the dialog without an owner window.
      Display(ex, Nothing)
   End Sub

   ''' <summary>
   ''' Displays the managed exception dialog
   ''' </summary>
   Public Sub Display(ByVal ex As Exception, ByVal owner As IWin32Window)
      Using dialog As New ExceptionDialogBox(ExtractExceptionDetails(ex), Me._Application)
         If Me._Font IsNot Nothing Then
            dialog.Font = Me._Font
         End If
         ' ShowDialog blocks, so the event log entry is written only after the user closes the
         ' dialog.
         dialog.ShowDialog(owner)
      End Using

      '
      ' Log to event log
      '
      WriteToEventLog(ex, EventLogEntryType.Error)

   End Sub

   ''' <summary>
   ''' Builds one entry per stack frame, each wrapping the same exception. File, line and column
   ''' come only from frames that have symbol information, and frames with no file name are marked
   ''' internal.
   ''' </summary>
   Private Function ExtractExceptionDetails(ByVal ex As Exception) As List(Of ExceptionEx)
      Dim exList As New List(Of ExceptionEx)
      Dim stackTrace As New StackTrace(ex, True)
      Dim stackFrames As StackFrame() = stackTrace.GetFrames()

      ' handle cases where the stack frame is not available
      If stackFrames Is Nothing Then
         ' With no frames, the list holds a single entry with no location fields set.
         exList.Add(New ExceptionEx(ex))
         Return exList
      End If

      For Each frame As StackFrame In stackFrames
         Dim newEx As New ExceptionEx(ex)
         newEx.FileName = frame.GetFileName()
         newEx.ClassName = frame.GetMethod().ReflectedType.FullName
         newEx.Method = FormatMethod(frame.GetMethod().Name)
         ' StackFrame reports 0 for the line and column when they are unknown.
         newEx.LineNumber = frame.GetFileLineNumber()
         newEx.Column = frame.GetFileColumnNumber()
         newEx.IsInternal = String.IsNullOrEmpty(newEx.FileName)
         exList.Add(newEx)
      Next
      Return exList
   End Function

   ''' <summary>
   ''' For example, "Void Button1_Click(Object)" loses everything up to the first space, has
   ''' underscores turned into colons and is cut at the parenthesis, giving "Button1:Click".
   ''' </summary>
   Private Function FormatMethod(ByVal method As String) As String
      Try
         If String.IsNullOrEmpty(method) Then Return method

         ' Usually the methods was returned in the format of [retValue] [methodName]
         Dim spaceIndex As Integer = method.IndexOf(" "c)
         ' Index 0 is excluded, so a leading space or parenthesis is left untouched.
         If spaceIndex > 0 Then
            method = method.Substring(spaceIndex + 1)
         End If

         method = method.Replace("_", ":")

         ' Remove the parameters to reduce the length when showing in the notification screen
         Dim parenthesisIndex As Integer = method.IndexOf("(")
         If parenthesisIndex > 0 Then
            method = method.Substring(0, parenthesisIndex)
         End If

         Return method
      Catch ex As Exception
         ' Returns the text in whatever state it reached before the failure.
         Return method
      End Try
   End Function

   ''' <summary>
   ''' Skips a null exception or one with a blank message. It writes ex.ToString(), which carries
   ''' the type, message and stack trace, to the Application log, and any failure is swallowed so
   ''' logging never throws to the caller.
   ''' </summary>
   Public Sub WriteToEventLog(ByVal ex As Exception, ByVal entryType As EventLogEntryType)
      Try
         ' No exception specified, silently exit
         If ex Is Nothing OrElse String.IsNullOrWhiteSpace(ex.Message) Then Return

         Using applicationLog As New EventLog(ApplicationEventLogName)
            applicationLog.Source = EventLogSource
            applicationLog.WriteEntry(ex.ToString(), entryType)
         End Using
      Catch
      End Try
   End Sub

#End Region

End Class
