<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRequirements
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
        Me.cboStudentID = New System.Windows.Forms.ComboBox()
        Me.lblTestVersion = New System.Windows.Forms.Label()
        Me.cboTestVersion = New System.Windows.Forms.ComboBox()
        Me.lblID = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cboStudentID
        '
        Me.cboStudentID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStudentID.FormattingEnabled = True
        Me.cboStudentID.Location = New System.Drawing.Point(96, 14)
        Me.cboStudentID.Name = "cboStudentID"
        Me.cboStudentID.Size = New System.Drawing.Size(205, 21)
        Me.cboStudentID.TabIndex = 1
        '
        'lblTestVersion
        '
        Me.lblTestVersion.AutoSize = True
        Me.lblTestVersion.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblTestVersion.Location = New System.Drawing.Point(13, 45)
        Me.lblTestVersion.Name = "lblTestVersion"
        Me.lblTestVersion.Size = New System.Drawing.Size(70, 13)
        Me.lblTestVersion.TabIndex = 2
        Me.lblTestVersion.Text = "&Test version:"
        '
        'cboTestVersion
        '
        Me.cboTestVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTestVersion.FormattingEnabled = True
        Me.cboTestVersion.Location = New System.Drawing.Point(96, 41)
        Me.cboTestVersion.Name = "cboTestVersion"
        Me.cboTestVersion.Size = New System.Drawing.Size(205, 21)
        Me.cboTestVersion.TabIndex = 3
        '
        'lblID
        '
        Me.lblID.AutoSize = True
        Me.lblID.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblID.Location = New System.Drawing.Point(13, 18)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(65, 13)
        Me.lblID.TabIndex = 0
        Me.lblID.Text = "&Student ID:"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(142, 102)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 26)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(228, 102)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 26)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmRequirements
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(311, 137)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblTestVersion)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.cboTestVersion)
        Me.Controls.Add(Me.cboStudentID)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRequirements"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ExamSoft Export Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboStudentID As System.Windows.Forms.ComboBox
    Friend WithEvents lblTestVersion As System.Windows.Forms.Label
    Friend WithEvents cboTestVersion As System.Windows.Forms.ComboBox
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
