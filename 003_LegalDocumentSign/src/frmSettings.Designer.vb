<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pb_exit = New DevExpress.XtraEditors.SimpleButton()
        Me.pb_spremi = New DevExpress.XtraEditors.SimpleButton()
        Me.WorkingMode = New DevExpress.XtraEditors.RadioGroup()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.FolderPanel = New DevExpress.XtraEditors.GroupControl()
        Me.SignedDirectory = New DevExpress.XtraEditors.TextEdit()
        Me.FileDirectory = New DevExpress.XtraEditors.TextEdit()
        Me.pb_signed_directory = New DevExpress.XtraEditors.SimpleButton()
        Me.pb_directory = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.CryptoAlgo = New DevExpress.XtraEditors.RadioGroup()
        CType(Me.WorkingMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FolderPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FolderPanel.SuspendLayout()
        CType(Me.SignedDirectory.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileDirectory.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.CryptoAlgo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pb_exit
        '
        Me.pb_exit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pb_exit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pb_exit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.pb_exit.Location = New System.Drawing.Point(429, 347)
        Me.pb_exit.Name = "pb_exit"
        Me.pb_exit.Size = New System.Drawing.Size(75, 23)
        Me.pb_exit.TabIndex = 103
        Me.pb_exit.Text = "Izlaz"
        '
        'pb_spremi
        '
        Me.pb_spremi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pb_spremi.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pb_spremi.ImageOptions.Image = My.Resources.Resources.save_16
        Me.pb_spremi.Location = New System.Drawing.Point(348, 347)
        Me.pb_spremi.Name = "pb_spremi"
        Me.pb_spremi.Size = New System.Drawing.Size(75, 23)
        Me.pb_spremi.TabIndex = 102
        Me.pb_spremi.Text = "Spremi"
        '
        'WorkingMode
        '
        Me.WorkingMode.Location = New System.Drawing.Point(14, 23)
        Me.WorkingMode.Name = "WorkingMode"
        Me.WorkingMode.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.WorkingMode.Properties.Appearance.Options.UseBackColor = True
        Me.WorkingMode.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.WorkingMode.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("L", "Veza na Contoso Lex Office"), New DevExpress.XtraEditors.Controls.RadioGroupItem("F", "Rad sa direktorijima")})
        Me.WorkingMode.Size = New System.Drawing.Size(253, 62)
        Me.WorkingMode.TabIndex = 1
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(14, 32)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(93, 13)
        Me.LabelControl1.TabIndex = 105
        Me.LabelControl1.Text = "Direktorij datoteka:"
        '
        'FolderPanel
        '
        Me.FolderPanel.Controls.Add(Me.SignedDirectory)
        Me.FolderPanel.Controls.Add(Me.FileDirectory)
        Me.FolderPanel.Controls.Add(Me.pb_signed_directory)
        Me.FolderPanel.Controls.Add(Me.pb_directory)
        Me.FolderPanel.Controls.Add(Me.LabelControl2)
        Me.FolderPanel.Controls.Add(Me.LabelControl1)
        Me.FolderPanel.Enabled = False
        Me.FolderPanel.Location = New System.Drawing.Point(12, 108)
        Me.FolderPanel.Name = "FolderPanel"
        Me.FolderPanel.Size = New System.Drawing.Size(492, 90)
        Me.FolderPanel.TabIndex = 2
        Me.FolderPanel.Text = "Rad sa direktorijima"
        '
        'SignedDirectory
        '
        Me.SignedDirectory.EnterMoveNextControl = True
        Me.SignedDirectory.Location = New System.Drawing.Point(119, 55)
        Me.SignedDirectory.Name = "SignedDirectory"
        Me.SignedDirectory.Size = New System.Drawing.Size(329, 20)
        Me.SignedDirectory.TabIndex = 4
        '
        'FileDirectory
        '
        Me.FileDirectory.EnterMoveNextControl = True
        Me.FileDirectory.Location = New System.Drawing.Point(119, 29)
        Me.FileDirectory.Name = "FileDirectory"
        Me.FileDirectory.Size = New System.Drawing.Size(329, 20)
        Me.FileDirectory.TabIndex = 3
        '
        'pb_signed_directory
        '
        Me.pb_signed_directory.AllowFocus = False
        Me.pb_signed_directory.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pb_signed_directory.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pb_signed_directory.Location = New System.Drawing.Point(454, 53)
        Me.pb_signed_directory.Name = "pb_signed_directory"
        Me.pb_signed_directory.Size = New System.Drawing.Size(31, 23)
        Me.pb_signed_directory.TabIndex = 102
        Me.pb_signed_directory.Text = "..."
        '
        'pb_directory
        '
        Me.pb_directory.AllowFocus = False
        Me.pb_directory.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pb_directory.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pb_directory.Location = New System.Drawing.Point(454, 27)
        Me.pb_directory.Name = "pb_directory"
        Me.pb_directory.Size = New System.Drawing.Size(31, 23)
        Me.pb_directory.TabIndex = 102
        Me.pb_directory.Text = "..."
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(14, 58)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(99, 13)
        Me.LabelControl2.TabIndex = 105
        Me.LabelControl2.Text = "Direktorij potpisanih:"
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.WorkingMode)
        Me.GroupControl2.Location = New System.Drawing.Point(12, 12)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(492, 90)
        Me.GroupControl2.TabIndex = 0
        Me.GroupControl2.Text = "Način rada"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.CryptoAlgo)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 203)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(492, 130)
        Me.GroupControl1.TabIndex = 2
        Me.GroupControl1.Text = "Kripto algoritam"
        '
        'CryptoAlgo
        '
        Me.CryptoAlgo.EditValue = ""
        Me.CryptoAlgo.Location = New System.Drawing.Point(13, 23)
        Me.CryptoAlgo.Name = "CryptoAlgo"
        Me.CryptoAlgo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.CryptoAlgo.Properties.Appearance.Options.UseBackColor = True
        Me.CryptoAlgo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.CryptoAlgo.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("SHA-1", "SHA-1"), New DevExpress.XtraEditors.Controls.RadioGroupItem("SHA-2", "SHA-2"), New DevExpress.XtraEditors.Controls.RadioGroupItem("SHA-256", "SHA-256")})
        Me.CryptoAlgo.Size = New System.Drawing.Size(155, 102)
        Me.CryptoAlgo.TabIndex = 0
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.pb_exit
        Me.ClientSize = New System.Drawing.Size(516, 382)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupControl2)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.FolderPanel)
        Me.Controls.Add(Me.pb_spremi)
        Me.Controls.Add(Me.pb_exit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.ShowIcon = False
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Postavke"
        CType(Me.WorkingMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FolderPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FolderPanel.ResumeLayout(False)
        Me.FolderPanel.PerformLayout()
        CType(Me.SignedDirectory.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileDirectory.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.CryptoAlgo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pb_spremi As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pb_exit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WorkingMode As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FolderPanel As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SignedDirectory As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FileDirectory As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pb_directory As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pb_signed_directory As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CryptoAlgo As DevExpress.XtraEditors.RadioGroup
End Class
