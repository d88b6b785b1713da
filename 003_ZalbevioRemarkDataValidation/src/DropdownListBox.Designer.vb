<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DropdownListBox
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DropdownListBox))
    Me.TableLayoutPanelMain = New System.Windows.Forms.TableLayoutPanel()
    Me.ButtonClear = New System.Windows.Forms.Button()
    Me.ListItems = New System.Windows.Forms.ListBox()
    Me.ButtonSave = New System.Windows.Forms.Button()
    Me.ButtonCancel = New System.Windows.Forms.Button()
    Me.LabelTitle = New System.Windows.Forms.Label()
    Me.TableLayoutPanelMain.SuspendLayout()
    Me.SuspendLayout()
    '
    'TableLayoutPanelMain
    '
    resources.ApplyResources(Me.TableLayoutPanelMain, "TableLayoutPanelMain")
    Me.TableLayoutPanelMain.Controls.Add(Me.ButtonClear, 3, 2)
    Me.TableLayoutPanelMain.Controls.Add(Me.ListItems, 0, 1)
    Me.TableLayoutPanelMain.Controls.Add(Me.ButtonSave, 0, 2)
    Me.TableLayoutPanelMain.Controls.Add(Me.ButtonCancel, 1, 2)
    Me.TableLayoutPanelMain.Controls.Add(Me.LabelTitle, 0, 0)
    Me.TableLayoutPanelMain.Name = "TableLayoutPanelMain"
    '
    'ButtonClear
    '
    resources.ApplyResources(Me.ButtonClear, "ButtonClear")
    Me.ButtonClear.Name = "ButtonClear"
    Me.ButtonClear.UseVisualStyleBackColor = True
    '
    'ListItems
    '
    Me.ListItems.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TableLayoutPanelMain.SetColumnSpan(Me.ListItems, 4)
    resources.ApplyResources(Me.ListItems, "ListItems")
    Me.ListItems.FormattingEnabled = True
    Me.ListItems.Name = "ListItems"
    Me.ListItems.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
    '
    'ButtonSave
    '
    resources.ApplyResources(Me.ButtonSave, "ButtonSave")
    Me.ButtonSave.Name = "ButtonSave"
    Me.ButtonSave.UseVisualStyleBackColor = True
    '
    'ButtonCancel
    '
    resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
    Me.ButtonCancel.Name = "ButtonCancel"
    Me.ButtonCancel.UseVisualStyleBackColor = True
    '
    'LabelTitle
    '
    resources.ApplyResources(Me.LabelTitle, "LabelTitle")
    Me.TableLayoutPanelMain.SetColumnSpan(Me.LabelTitle, 4)
    Me.LabelTitle.Name = "LabelTitle"
    '
    'DropdownListBox
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.TableLayoutPanelMain)
    Me.Name = "DropdownListBox"
    Me.TableLayoutPanelMain.ResumeLayout(False)
    Me.TableLayoutPanelMain.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents TableLayoutPanelMain As TableLayoutPanel
  Friend WithEvents ListItems As ListBox
  Friend WithEvents ButtonSave As Button
  Friend WithEvents ButtonCancel As Button
  Friend WithEvents LabelTitle As Label
  Friend WithEvents ButtonClear As Button
End Class
