<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WarningToast
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WarningToast))
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.tmrProgress = New System.Windows.Forms.Timer(Me.components)
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblClose = New System.Windows.Forms.Label()
        Me.tmrDismiss = New System.Windows.Forms.Timer(Me.components)
        Me.lblIcon = New System.Windows.Forms.Label()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMessage
        '
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.tlpMain.SetColumnSpan(Me.lblMessage, 2)
        Me.lblMessage.Name = "lblMessage"
        '
        'tmrProgress
        '
        Me.tmrProgress.Enabled = True
        Me.tmrProgress.Interval = 500
        '
        'lblHeader
        '
        Me.lblHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(6, Byte), Integer))
        resources.ApplyResources(Me.lblHeader, "lblHeader")
        Me.lblHeader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer))
        Me.lblHeader.Name = "lblHeader"
        '
        'lblClose
        '
        resources.ApplyResources(Me.lblClose, "lblClose")
        Me.lblClose.ForeColor = System.Drawing.Color.Gray
        Me.lblClose.Name = "lblClose"
        '
        'tmrDismiss
        '
        Me.tmrDismiss.Enabled = True
        Me.tmrDismiss.Interval = 5000
        '
        'lblIcon
        '
        resources.ApplyResources(Me.lblIcon, "lblIcon")
        Me.lblIcon.Name = "lblIcon"
        '
        'tlpMain
        '
        resources.ApplyResources(Me.tlpMain, "tlpMain")
        Me.tlpMain.Controls.Add(Me.lblIcon, 0, 1)
        Me.tlpMain.Controls.Add(Me.lblMessage, 1, 1)
        Me.tlpMain.Controls.Add(Me.lblClose, 2, 0)
        Me.tlpMain.Name = "tlpMain"
        '
        'WarningToast
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.tlpMain)
        Me.Controls.Add(Me.lblHeader)
        Me.ForeColor = System.Drawing.Color.DimGray
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "WarningToast"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMessage As Label
    Friend WithEvents tmrProgress As Timer
    Friend WithEvents lblHeader As Label
    Friend WithEvents lblClose As Label
    Friend WithEvents tmrDismiss As Timer
    Friend WithEvents lblIcon As Label
    Friend WithEvents tlpMain As TableLayoutPanel
End Class
