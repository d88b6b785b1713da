<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CriteriaTips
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CriteriaTips))
        Me.RichTextBoxTip = New System.Windows.Forms.RichTextBox()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.LabelKeepOpenTip = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'RichTextBoxTip
        '
        Me.RichTextBoxTip.BackColor = System.Drawing.Color.FromArgb(CType(CType(31, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(31, Byte), Integer))
        Me.RichTextBoxTip.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.RichTextBoxTip, "RichTextBoxTip")
        Me.RichTextBoxTip.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.RichTextBoxTip.Name = "RichTextBoxTip"
        Me.RichTextBoxTip.ReadOnly = True
        '
        'ButtonClose
        '
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.BackColor = System.Drawing.Color.White
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.UseVisualStyleBackColor = False
        '
        'LabelKeepOpenTip
        '
        resources.ApplyResources(Me.LabelKeepOpenTip, "LabelKeepOpenTip")
        Me.LabelKeepOpenTip.ForeColor = System.Drawing.Color.FromArgb(CType(CType(31, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(31, Byte), Integer))
        Me.LabelKeepOpenTip.Name = "LabelKeepOpenTip"
        '
        'CriteriaTips
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelKeepOpenTip)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.RichTextBoxTip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "CriteriaTips"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RichTextBoxTip As RichTextBox
    Friend WithEvents ButtonClose As Button
    Friend WithEvents LabelKeepOpenTip As Label
End Class
