<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AccessError
    Inherits DevComponents.DotNetBar.Metro.MetroForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccessError))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.cmdOK = New DevComponents.DotNetBar.ButtonX()
        Me.lblDetails = New DevComponents.DotNetBar.LabelX()
        Me.lblAdmin = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.Name = "lblTitle"
        '
        'cmdOK
        '
        Me.cmdOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta
        Me.cmdOK.CustomColorName = "MetroBlue"
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        '
        'lblDetails
        '
        Me.lblDetails.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.lblDetails, "lblDetails")
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.PaddingLeft = 8
        Me.lblDetails.PaddingRight = 8
        Me.lblDetails.TextLineAlignment = System.Drawing.StringAlignment.Near
        Me.lblDetails.WordWrap = True
        '
        'lblAdmin
        '
        resources.ApplyResources(Me.lblAdmin, "lblAdmin")
        Me.lblAdmin.Name = "lblAdmin"
        '
        'frmAccessError
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ControlBox = False
        Me.Controls.Add(Me.lblAdmin)
        Me.Controls.Add(Me.lblDetails)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblTitle)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccessError"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents cmdOK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents lblDetails As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblAdmin As System.Windows.Forms.Label
End Class
