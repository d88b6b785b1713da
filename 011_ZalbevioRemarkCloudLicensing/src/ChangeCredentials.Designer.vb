<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChangeCredentials
  Inherits AeroForm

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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChangeCredentials))
    Me.txtAuthCode = New System.Windows.Forms.MaskedTextBox()
    Me.lblSerialNumber = New System.Windows.Forms.Label()
    Me.lblAuthCode = New System.Windows.Forms.Label()
    Me.txtSerialNumber = New System.Windows.Forms.TextBox()
    Me.cmdUpdate = New System.Windows.Forms.Button()
    Me.lblHeader = New System.Windows.Forms.Label()
    Me.lblMessage = New System.Windows.Forms.Label()
    Me.lblSubTitle = New System.Windows.Forms.Label()
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
    Me.tlpMain.SuspendLayout()
    Me.SuspendLayout()
    '
    'txtAuthCode
    '
    Me.txtAuthCode.BackColor = System.Drawing.Color.White
    Me.txtAuthCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.tlpMain.SetColumnSpan(Me.txtAuthCode, 3)
    Me.txtAuthCode.ForeColor = System.Drawing.Color.Black
    resources.ApplyResources(Me.txtAuthCode, "txtAuthCode")
    Me.txtAuthCode.Name = "txtAuthCode"
    '
    'lblSerialNumber
    '
    resources.ApplyResources(Me.lblSerialNumber, "lblSerialNumber")
    Me.lblSerialNumber.Name = "lblSerialNumber"
    '
    'lblAuthCode
    '
    resources.ApplyResources(Me.lblAuthCode, "lblAuthCode")
    Me.lblAuthCode.Name = "lblAuthCode"
    '
    'txtSerialNumber
    '
    Me.txtSerialNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.tlpMain.SetColumnSpan(Me.txtSerialNumber, 3)
    resources.ApplyResources(Me.txtSerialNumber, "txtSerialNumber")
    Me.txtSerialNumber.Name = "txtSerialNumber"
    '
    'cmdUpdate
    '
    resources.ApplyResources(Me.cmdUpdate, "cmdUpdate")
    Me.cmdUpdate.BackColor = System.Drawing.Color.LightGray
    Me.cmdUpdate.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
    Me.cmdUpdate.ForeColor = System.Drawing.Color.Black
    Me.cmdUpdate.Name = "cmdUpdate"
    Me.cmdUpdate.UseVisualStyleBackColor = False
    '
    'lblHeader
    '
    Me.lblHeader.BackColor = System.Drawing.Color.DarkOrange
    resources.ApplyResources(Me.lblHeader, "lblHeader")
    Me.lblHeader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer))
    Me.lblHeader.Name = "lblHeader"
    '
    'lblMessage
    '
    resources.ApplyResources(Me.lblMessage, "lblMessage")
    Me.tlpMain.SetColumnSpan(Me.lblMessage, 4)
    Me.lblMessage.Name = "lblMessage"
    '
    'lblSubTitle
    '
    resources.ApplyResources(Me.lblSubTitle, "lblSubTitle")
    Me.tlpMain.SetColumnSpan(Me.lblSubTitle, 4)
    Me.lblSubTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(86, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(86, Byte), Integer))
    Me.lblSubTitle.Name = "lblSubTitle"
    '
    'cmdCancel
    '
    resources.ApplyResources(Me.cmdCancel, "cmdCancel")
    Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.Silver
    Me.cmdCancel.ForeColor = System.Drawing.Color.Black
    Me.cmdCancel.Name = "cmdCancel"
    '
    'tlpMain
    '
    resources.ApplyResources(Me.tlpMain, "tlpMain")
    Me.tlpMain.Controls.Add(Me.cmdCancel, 3, 4)
    Me.tlpMain.Controls.Add(Me.lblMessage, 0, 1)
    Me.tlpMain.Controls.Add(Me.txtAuthCode, 1, 3)
    Me.tlpMain.Controls.Add(Me.txtSerialNumber, 1, 2)
    Me.tlpMain.Controls.Add(Me.cmdUpdate, 2, 4)
    Me.tlpMain.Controls.Add(Me.lblSubTitle, 0, 0)
    Me.tlpMain.Controls.Add(Me.lblAuthCode, 0, 3)
    Me.tlpMain.Controls.Add(Me.lblSerialNumber, 0, 2)
    Me.tlpMain.Name = "tlpMain"
    '
    'ChangeCredentials
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.White
    Me.Controls.Add(Me.tlpMain)
    Me.Controls.Add(Me.lblHeader)
    Me.ForeColor = System.Drawing.Color.DimGray
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.Name = "ChangeCredentials"
    Me.tlpMain.ResumeLayout(False)
    Me.tlpMain.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents txtAuthCode As System.Windows.Forms.MaskedTextBox
  Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
  Friend WithEvents lblAuthCode As System.Windows.Forms.Label
  Friend WithEvents txtSerialNumber As System.Windows.Forms.TextBox
  Friend WithEvents cmdUpdate As System.Windows.Forms.Button
  Friend WithEvents lblHeader As System.Windows.Forms.Label
  Friend WithEvents lblMessage As System.Windows.Forms.Label
  Friend WithEvents lblSubTitle As System.Windows.Forms.Label
  Friend WithEvents cmdCancel As System.Windows.Forms.Button
  Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
End Class
