' A COM-exposed entry point that opens the modal editor dialog for a template and an optional
' profile name. Every Show overload funnels into the Template overload, which copies the auto-run
' setting into the dialog and reads back the active profile and the run-on-exit choice once it
' closes. Errors are written to the event log and rethrown. Help requests from the dialog open the
' configured help file at a topic.
Imports Zalbevio.Remark.Template
Imports Zalbevio.Remark.TemplateInterop
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' These three GUIDs identify the class, interface and events to COM clients and must stay fixed
''' once registered.
''' </summary>
<ComClass(Editor.ClassId, Editor.InterfaceId, Editor.EventsId)> _
Public Class Editor

  Public Const ClassId As String = "a88ff309-09e0-4921-840f-5026da63898b"
  Public Const InterfaceId As String = "b2e1a9a2-391c-4412-9312-6dbe777f1ff4"
  Public Const EventsId As String = "ad51d5a4-ff77-4aed-83c1-3a260800f001"

  Public Property HelpFile As String = String.Empty
  Public Property HelpTopicId As Integer

  Private _activeProfileName As String = String.Empty
  Public ReadOnly Property ActiveProfileName As String
    Get
      Return _activeProfileName
    End Get
  End Property

  Private _isAutoRunEnabled As Boolean = True
  Public Property IsAutoRunEnabled As Boolean
    Get
      Return _isAutoRunEnabled
    End Get
    Set(value As Boolean)
      _isAutoRunEnabled = value
    End Set
  End Property

  Private _autoRunProfileOnExit As Boolean
  Public ReadOnly Property AutoRunProfileOnExit As Boolean
    Get
      Return _autoRunProfileOnExit
    End Get
  End Property

  ''' <summary>
  ''' COM creation needs a public parameterless constructor.
  ''' </summary>
  Sub New()
  End Sub

  ''' <summary>
  ''' Hidden from COM, so COM callers go through the OfficeTemplate overload.
  ''' </summary>
  <ComVisible(False)>
  Public Sub Show(template As Template)
    Me.Show(template, String.Empty)
  End Sub

  Public Sub Show(officeTemplate As OfficeTemplate, profile As String)
    Try
      If officeTemplate Is Nothing Then Throw New ArgumentNullException(NameOf(officeTemplate))
      Me.Show(officeTemplate.Base, profile)
    Catch ex As Exception
      Common.WriteEventLogEntry(ex)
      Throw
    End Try
  End Sub

  <ComVisible(False)>
  Public Sub Show(template As Template, profile As String)
    Try
      If template Is Nothing Then Throw New ArgumentNullException(NameOf(template))

      Using dialog As New EditorDialog(template, profile) With {
        .IsAutoRunEnabled = Me.IsAutoRunEnabled
      }
        ' The help handler is attached only while the dialog is showing and is removed before the
        ' dialog is disposed.
        AddHandler dialog.ShowHelp, AddressOf ShowHelp
        dialog.ShowDialog()
        RemoveHandler dialog.ShowHelp, AddressOf ShowHelp

        ' These are read after ShowDialog returns, so they reflect the dialog's final state until
        ' the next Show call.
        _activeProfileName = dialog.ActiveProfileName
        _autoRunProfileOnExit = dialog.RunProfileOnExit
      End Using
    Catch ex As Exception
      Common.WriteEventLogEntry(ex)
      Throw
    End Try
  End Sub

  Private Sub ShowHelp(parent As Form)
    ' A missing help file is silently ignored, and display errors are logged without being
    ' rethrown.
    If File.Exists(Me.HelpFile) Then
      Try
        System.Windows.Forms.Help.ShowHelp(parent, Me.HelpFile, HelpNavigator.TopicId, CStr(Me.HelpTopicId))
      Catch ex As Exception
        Common.WriteEventLogEntry(ex)
      End Try
    End If
  End Sub

End Class
