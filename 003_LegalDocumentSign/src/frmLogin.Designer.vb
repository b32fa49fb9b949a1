<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogin))
        Me.pb_exit = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.Username = New DevExpress.XtraEditors.TextEdit()
        Me.Password = New DevExpress.XtraEditors.TextEdit()
        Me.ServerList = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.pictureEdit1 = New DevExpress.XtraEditors.PictureEdit()
        Me.pb_login = New DevExpress.XtraEditors.SimpleButton()
        Me.pb_settings = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.Username.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Password.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServerList.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pb_exit
        '
        Me.pb_exit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pb_exit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pb_exit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.pb_exit.Location = New System.Drawing.Point(183, 186)
        Me.pb_exit.Name = "pb_exit"
        Me.pb_exit.Size = New System.Drawing.Size(75, 23)
        Me.pb_exit.TabIndex = 101
        Me.pb_exit.Text = "Izlaz"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(27, 85)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(52, 13)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "Username:"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(27, 111)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl2.TabIndex = 1
        Me.LabelControl2.Text = "Password:"
        '
        'Username
        '
        Me.Username.EnterMoveNextControl = True
        Me.Username.Location = New System.Drawing.Point(93, 82)
        Me.Username.Name = "Username"
        Me.Username.Size = New System.Drawing.Size(165, 20)
        Me.Username.TabIndex = 0
        '
        'Password
        '
        Me.Password.EnterMoveNextControl = True
        Me.Password.Location = New System.Drawing.Point(93, 108)
        Me.Password.Name = "Password"
        Me.Password.Properties.MaxLength = 100
        Me.Password.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(8226)
        Me.Password.Size = New System.Drawing.Size(165, 20)
        Me.Password.TabIndex = 1
        '
        'ServerList
        '
        Me.ServerList.EnterMoveNextControl = True
        Me.ServerList.Location = New System.Drawing.Point(93, 135)
        Me.ServerList.Name = "ServerList"
        Me.ServerList.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ServerList.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "Naziv", 100, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Default, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.[Default])})
        Me.ServerList.Properties.DisplayMember = "Name"
        Me.ServerList.Properties.DropDownRows = 8
        Me.ServerList.Properties.NullText = ""
        Me.ServerList.Properties.ShowFooter = False
        Me.ServerList.Properties.ShowHeader = False
        Me.ServerList.Properties.ValueMember = "Id"
        Me.ServerList.Size = New System.Drawing.Size(165, 20)
        Me.ServerList.TabIndex = 2
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(29, 138)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl3.TabIndex = 1
        Me.LabelControl3.Text = "Server:"
        '
        'pictureEdit1
        '
        Me.pictureEdit1.Cursor = System.Windows.Forms.Cursors.Default
        Me.pictureEdit1.EditValue = resources.GetObject("pictureEdit1.EditValue")
        Me.pictureEdit1.Location = New System.Drawing.Point(65, 12)
        Me.pictureEdit1.Name = "pictureEdit1"
        Me.pictureEdit1.Properties.AllowFocused = False
        Me.pictureEdit1.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.pictureEdit1.Properties.Appearance.Options.UseBackColor = True
        Me.pictureEdit1.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pictureEdit1.Properties.ShowMenu = False
        Me.pictureEdit1.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.pictureEdit1.Size = New System.Drawing.Size(160, 48)
        Me.pictureEdit1.TabIndex = 102
        '
        'pb_login
        '
        Me.pb_login.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pb_login.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pb_login.ImageOptions.Image = My.Resources.Resources.save_16
        Me.pb_login.Location = New System.Drawing.Point(102, 186)
        Me.pb_login.Name = "pb_login"
        Me.pb_login.Size = New System.Drawing.Size(75, 23)
        Me.pb_login.TabIndex = 100
        Me.pb_login.Text = "Prijava"
        '
        'pb_settings
        '
        Me.pb_settings.AllowFocus = False
        Me.pb_settings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pb_settings.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pb_settings.ImageOptions.Image = My.Resources.Resources.gear_16
        Me.pb_settings.Location = New System.Drawing.Point(27, 186)
        Me.pb_settings.Name = "pb_settings"
        Me.pb_settings.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.pb_settings.Size = New System.Drawing.Size(27, 23)
        Me.pb_settings.TabIndex = 100
        '
        'frmLogin
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.pb_exit
        Me.ClientSize = New System.Drawing.Size(284, 221)
        Me.ControlBox = False
        Me.Controls.Add(Me.pictureEdit1)
        Me.Controls.Add(Me.ServerList)
        Me.Controls.Add(Me.Password)
        Me.Controls.Add(Me.Username)
        Me.Controls.Add(Me.LabelControl3)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.pb_settings)
        Me.Controls.Add(Me.pb_login)
        Me.Controls.Add(Me.pb_exit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.ShowIcon = False
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Prijava na sustav"
        CType(Me.Username.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Password.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServerList.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pb_exit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pb_login As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Username As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Password As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ServerList As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Private WithEvents pictureEdit1 As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents pb_settings As DevExpress.XtraEditors.SimpleButton
End Class
