<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManualActivation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ManualActivation))
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblActivateURL = New System.Windows.Forms.LinkLabel()
        Me.lblSubTitle = New System.Windows.Forms.Label()
        Me.lblRunApp = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lnkSaveToken = New System.Windows.Forms.LinkLabel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tlpFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lnkSupport = New System.Windows.Forms.LinkLabel()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.tlpMain.SuspendLayout()
        Me.tlpFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        resources.ApplyResources(Me.tlpMain, "tlpMain")
        Me.tlpMain.Controls.Add(Me.lblTitle, 1, 0)
        Me.tlpMain.Controls.Add(Me.Label1, 1, 9)
        Me.tlpMain.Controls.Add(Me.lblActivateURL, 1, 5)
        Me.tlpMain.Controls.Add(Me.lblSubTitle, 1, 1)
        Me.tlpMain.Controls.Add(Me.lblRunApp, 1, 8)
        Me.tlpMain.Controls.Add(Me.lblMessage, 1, 2)
        Me.tlpMain.Controls.Add(Me.Label5, 1, 7)
        Me.tlpMain.Controls.Add(Me.lnkSaveToken, 1, 3)
        Me.tlpMain.Controls.Add(Me.Label4, 1, 6)
        Me.tlpMain.Controls.Add(Me.Label2, 1, 4)
        Me.tlpMain.Name = "tlpMain"
        '
        'lblTitle
        '
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblTitle.Name = "lblTitle"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'lblActivateURL
        '
        Me.lblActivateURL.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        resources.ApplyResources(Me.lblActivateURL, "lblActivateURL")
        Me.lblActivateURL.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblActivateURL.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lblActivateURL.Name = "lblActivateURL"
        Me.lblActivateURL.TabStop = True
        Me.lblActivateURL.UseCompatibleTextRendering = True
        Me.lblActivateURL.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        '
        'lblSubTitle
        '
        resources.ApplyResources(Me.lblSubTitle, "lblSubTitle")
        Me.lblSubTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(86, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lblSubTitle.Name = "lblSubTitle"
        '
        'lblRunApp
        '
        resources.ApplyResources(Me.lblRunApp, "lblRunApp")
        Me.lblRunApp.Name = "lblRunApp"
        '
        'lblMessage
        '
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.lblMessage.Name = "lblMessage"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'lnkSaveToken
        '
        Me.lnkSaveToken.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        resources.ApplyResources(Me.lnkSaveToken, "lnkSaveToken")
        Me.lnkSaveToken.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkSaveToken.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lnkSaveToken.Name = "lnkSaveToken"
        Me.lnkSaveToken.TabStop = True
        Me.lnkSaveToken.UseCompatibleTextRendering = True
        Me.lnkSaveToken.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'tlpFooter
        '
        resources.ApplyResources(Me.tlpFooter, "tlpFooter")
        Me.tlpFooter.Controls.Add(Me.cmdClose, 1, 0)
        Me.tlpFooter.Controls.Add(Me.lnkSupport, 0, 0)
        Me.tlpFooter.Name = "tlpFooter"
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.cmdClose.ForeColor = System.Drawing.Color.Black
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'lnkSupport
        '
        Me.lnkSupport.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        resources.ApplyResources(Me.lnkSupport, "lnkSupport")
        Me.lnkSupport.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkSupport.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lnkSupport.Name = "lnkSupport"
        Me.lnkSupport.TabStop = True
        Me.lnkSupport.UseCompatibleTextRendering = True
        Me.lnkSupport.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        '
        'lblHeader
        '
        Me.lblHeader.BackColor = System.Drawing.Color.DarkOrange
        resources.ApplyResources(Me.lblHeader, "lblHeader")
        Me.lblHeader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer))
        Me.lblHeader.Name = "lblHeader"
        '
        'ManualActivation
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.tlpMain)
        Me.Controls.Add(Me.tlpFooter)
        Me.Controls.Add(Me.lblHeader)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.Color.DimGray
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ManualActivation"
        Me.ShowIcon = False
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpFooter.ResumeLayout(False)
        Me.tlpFooter.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblHeader As Label
    Friend WithEvents cmdClose As Button
    Friend WithEvents lnkSupport As LinkLabel
    Friend WithEvents tlpFooter As TableLayoutPanel
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents lblTitle As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents lblActivateURL As LinkLabel
    Friend WithEvents lblSubTitle As Label
    Friend WithEvents lblRunApp As Label
    Friend WithEvents lblMessage As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents lnkSaveToken As LinkLabel
    Friend WithEvents Label4 As Label
    Friend WithEvents Label2 As Label
End Class
