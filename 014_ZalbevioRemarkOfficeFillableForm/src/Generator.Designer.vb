<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Generator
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Generator))
        Me.cmdTemplateDirectory = New System.Windows.Forms.Button()
        Me.txtTemplateDirectory = New System.Windows.Forms.TextBox()
        Me.fbdFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblTemplateDirectory = New System.Windows.Forms.Label()
        Me.cmdGenerate = New System.Windows.Forms.Button()
        Me.chkEditOnFailure = New System.Windows.Forms.CheckBox()
        Me.chkOpenOnSuccess = New System.Windows.Forms.CheckBox()
        Me.lblDirections = New System.Windows.Forms.Label()
        Me.pgbProgress = New System.Windows.Forms.ProgressBar()
        Me.lblMaxChars = New System.Windows.Forms.Label()
        Me.lblExistingPdfs = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdTemplateDirectory
        '
        Me.cmdTemplateDirectory.AutoSize = True
        Me.cmdTemplateDirectory.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTemplateDirectory.Location = New System.Drawing.Point(667, 105)
        Me.cmdTemplateDirectory.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdTemplateDirectory.Name = "cmdTemplateDirectory"
        Me.cmdTemplateDirectory.Size = New System.Drawing.Size(93, 28)
        Me.cmdTemplateDirectory.TabIndex = 3
        Me.cmdTemplateDirectory.Text = "&Browse..."
        Me.cmdTemplateDirectory.UseVisualStyleBackColor = True
        '
        'txtTemplateDirectory
        '
        Me.txtTemplateDirectory.BackColor = System.Drawing.SystemColors.Window
        Me.txtTemplateDirectory.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTemplateDirectory.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTemplateDirectory.Location = New System.Drawing.Point(15, 75)
        Me.txtTemplateDirectory.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtTemplateDirectory.Name = "txtTemplateDirectory"
        Me.txtTemplateDirectory.Size = New System.Drawing.Size(745, 22)
        Me.txtTemplateDirectory.TabIndex = 2
        '
        'fbdFolder
        '
        Me.fbdFolder.ShowNewFolderButton = False
        '
        'lblTemplateDirectory
        '
        Me.lblTemplateDirectory.AutoSize = True
        Me.lblTemplateDirectory.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTemplateDirectory.Location = New System.Drawing.Point(12, 55)
        Me.lblTemplateDirectory.Name = "lblTemplateDirectory"
        Me.lblTemplateDirectory.Size = New System.Drawing.Size(124, 16)
        Me.lblTemplateDirectory.TabIndex = 1
        Me.lblTemplateDirectory.Text = "&Template directory:"
        '
        'cmdGenerate
        '
        Me.cmdGenerate.AutoSize = True
        Me.cmdGenerate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGenerate.Location = New System.Drawing.Point(307, 293)
        Me.cmdGenerate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdGenerate.Name = "cmdGenerate"
        Me.cmdGenerate.Size = New System.Drawing.Size(158, 28)
        Me.cmdGenerate.TabIndex = 6
        Me.cmdGenerate.Text = "&Generate Fillable PDFs"
        Me.cmdGenerate.UseVisualStyleBackColor = True
        '
        'chkEditOnFailure
        '
        Me.chkEditOnFailure.AutoSize = True
        Me.chkEditOnFailure.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEditOnFailure.Location = New System.Drawing.Point(15, 133)
        Me.chkEditOnFailure.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkEditOnFailure.Name = "chkEditOnFailure"
        Me.chkEditOnFailure.Size = New System.Drawing.Size(299, 20)
        Me.chkEditOnFailure.TabIndex = 5
        Me.chkEditOnFailure.Text = "Open templates that &fail in the Template Editor"
        Me.chkEditOnFailure.UseVisualStyleBackColor = True
        '
        'chkOpenOnSuccess
        '
        Me.chkOpenOnSuccess.AutoSize = True
        Me.chkOpenOnSuccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOpenOnSuccess.Location = New System.Drawing.Point(15, 105)
        Me.chkOpenOnSuccess.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkOpenOnSuccess.Name = "chkOpenOnSuccess"
        Me.chkOpenOnSuccess.Size = New System.Drawing.Size(237, 20)
        Me.chkOpenOnSuccess.TabIndex = 4
        Me.chkOpenOnSuccess.Text = "&Open fillable PDFs in default viewer"
        Me.chkOpenOnSuccess.UseVisualStyleBackColor = True
        '
        'lblDirections
        '
        Me.lblDirections.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblDirections.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDirections.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDirections.ForeColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        Me.lblDirections.Location = New System.Drawing.Point(0, 0)
        Me.lblDirections.Name = "lblDirections"
        Me.lblDirections.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.lblDirections.Size = New System.Drawing.Size(772, 42)
        Me.lblDirections.TabIndex = 0
        Me.lblDirections.Text = "Generate fillable PDFs for Office Templates located in the specified directory."
        '
        'pgbProgress
        '
        Me.pgbProgress.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pgbProgress.Location = New System.Drawing.Point(0, 336)
        Me.pgbProgress.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.pgbProgress.Name = "pgbProgress"
        Me.pgbProgress.Size = New System.Drawing.Size(772, 21)
        Me.pgbProgress.TabIndex = 7
        Me.pgbProgress.Visible = False
        '
        'lblMaxChars
        '
        Me.lblMaxChars.AutoSize = True
        Me.lblMaxChars.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.lblMaxChars.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMaxChars.ForeColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(55, Byte), Integer))
        Me.lblMaxChars.Location = New System.Drawing.Point(15, 206)
        Me.lblMaxChars.Name = "lblMaxChars"
        Me.lblMaxChars.Padding = New System.Windows.Forms.Padding(4)
        Me.lblMaxChars.Size = New System.Drawing.Size(340, 27)
        Me.lblMaxChars.TabIndex = 8
        Me.lblMaxChars.Text = "Generation will fail for file paths beyond 260 characters"
        '
        'lblExistingPdfs
        '
        Me.lblExistingPdfs.AutoSize = True
        Me.lblExistingPdfs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.lblExistingPdfs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblExistingPdfs.ForeColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(55, Byte), Integer))
        Me.lblExistingPdfs.Location = New System.Drawing.Point(15, 168)
        Me.lblExistingPdfs.Name = "lblExistingPdfs"
        Me.lblExistingPdfs.Padding = New System.Windows.Forms.Padding(4)
        Me.lblExistingPdfs.Size = New System.Drawing.Size(574, 27)
        Me.lblExistingPdfs.TabIndex = 9
        Me.lblExistingPdfs.Text = "Existing PDFs with the same name as the template will be used as the source for t" &
    "he fillable PDF"
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        Me.lblVersion.Location = New System.Drawing.Point(0, 313)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Padding = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.lblVersion.Size = New System.Drawing.Size(772, 23)
        Me.lblVersion.TabIndex = 10
        Me.lblVersion.Text = "1.0.0.0"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Generator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(772, 357)
        Me.Controls.Add(Me.lblTemplateDirectory)
        Me.Controls.Add(Me.cmdGenerate)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblExistingPdfs)
        Me.Controls.Add(Me.lblMaxChars)
        Me.Controls.Add(Me.pgbProgress)
        Me.Controls.Add(Me.lblDirections)
        Me.Controls.Add(Me.chkOpenOnSuccess)
        Me.Controls.Add(Me.chkEditOnFailure)
        Me.Controls.Add(Me.txtTemplateDirectory)
        Me.Controls.Add(Me.cmdTemplateDirectory)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "Generator"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Remark Office Fillable PDF Generator"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdTemplateDirectory As Button
    Friend WithEvents txtTemplateDirectory As TextBox
    Friend WithEvents fbdFolder As FolderBrowserDialog
    Friend WithEvents lblTemplateDirectory As Label
    Friend WithEvents cmdGenerate As Button
    Friend WithEvents chkEditOnFailure As CheckBox
    Friend WithEvents chkOpenOnSuccess As CheckBox
    Friend WithEvents lblDirections As Label
    Friend WithEvents pgbProgress As ProgressBar
    Friend WithEvents lblMaxChars As Label
    Friend WithEvents lblExistingPdfs As Label
    Friend WithEvents lblVersion As Label
End Class
