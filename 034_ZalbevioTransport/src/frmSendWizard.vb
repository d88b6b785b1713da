' Declares the designer-side half of a send-wizard form: the controls for a list of files, a group
' for picking a folder and a filter pattern, and buttons to add or remove files, all laid on a
' body panel. Dispose frees the designer's component container before the base form cleans up. The
' class also exposes a LoadDefaults event and holds a temporary folder path.
Option Explicit On
Imports EasyByte
Imports dznet.classes
Imports Zalbevio.Transport.Security.Manager
Imports Zalbevio.Remark.Exceptions.Handler
Imports DevComponents.DotNetBar

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Friend Class frmSendWizard
	Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		' The Finally block makes the base form's cleanup run even if disposing the container
		' throws.
		Try
			If disposing Then
				' The container stays Nothing when no designer component needs it, so it is
				' checked first.
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
		Finally
            MyBase.Dispose(disposing)
		End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lstSendFiles As DevComponents.DotNetBar.Controls.ListViewEx
    Friend WithEvents lblFileList As System.Windows.Forms.Label
    ''' <summary>
    ''' The group holding the folder and filter inputs for adding files by pattern.
    ''' </summary>
    Friend WithEvents gpbPattern As System.Windows.Forms.GroupBox
    Friend WithEvents cmdAddPattern As DevComponents.DotNetBar.ButtonX
    Friend WithEvents txtPatternFilter As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblPatternFilter As System.Windows.Forms.Label
    Friend WithEvents cmdPatternFolder As DevComponents.DotNetBar.ButtonX
    Friend WithEvents txtPatternFolder As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents cmdRemoveFile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdAddFile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents pnlBody As System.Windows.Forms.Panel
#End Region

#Region " Public Objects "

    ''' <summary>
    ''' Handlers must match the LoadDefaultsEventHandler delegate signature.
    ''' </summary>
    Public Event LoadDefaults As LoadDefaultsEventHandler
#End Region

#Region " Private Objects "

    ' Public properties
    Friend sTempFolder As String

    ' Private booleans
#End Region

End Class
