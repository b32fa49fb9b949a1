<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGroup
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
        Me.components = New System.ComponentModel.Container()
        Me.Naziv = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.pb_spremi = New DevExpress.XtraEditors.SimpleButton()
        Me.pb_exit = New DevExpress.XtraEditors.SimpleButton()
        Me.TM = New ObdaBex.Database.TransactionManager(Me.components)
        Me.Uvjet = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.Naziv.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Uvjet.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Naziv
        '
        Me.Naziv.EnterMoveNextControl = True
        Me.Naziv.Location = New System.Drawing.Point(78, 9)
        Me.Naziv.Name = "Naziv"
        Me.Naziv.Properties.MaxLength = 100
        Me.Naziv.Size = New System.Drawing.Size(310, 20)
        Me.Naziv.TabIndex = 0
        Me.TM.SettmBindableProperty(Me.Naziv, "")
        Me.TM.SettmColumnName(Me.Naziv, "naziv")
        Me.TM.SettmDataFormatString(Me.Naziv, "")
        Me.TM.SettmDefaultValue(Me.Naziv, "")
        Me.TM.SettmGroupBy(Me.Naziv, "")
        Me.TM.SettmHaving(Me.Naziv, "")
        Me.TM.SettmNullValue(Me.Naziv, "")
        Me.TM.SettmSelectExpression(Me.Naziv, "")
        Me.TM.SettmUseInInsert(Me.Naziv, True)
        Me.TM.SettmUseInSelect(Me.Naziv, True)
        Me.TM.SettmUseInUpdate(Me.Naziv, True)
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(12, 38)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl2.TabIndex = 105
        Me.LabelControl2.Text = "Uvjet:"
        Me.TM.SettmBindableProperty(Me.LabelControl2, "")
        Me.TM.SettmColumnName(Me.LabelControl2, "")
        Me.TM.SettmDataFormatString(Me.LabelControl2, "")
        Me.TM.SettmDefaultValue(Me.LabelControl2, "")
        Me.TM.SettmGroupBy(Me.LabelControl2, "")
        Me.TM.SettmHaving(Me.LabelControl2, "")
        Me.TM.SettmNullValue(Me.LabelControl2, "")
        Me.TM.SettmSelectExpression(Me.LabelControl2, "")
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 12)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl1.TabIndex = 106
        Me.LabelControl1.Text = "Naziv:"
        Me.TM.SettmBindableProperty(Me.LabelControl1, "")
        Me.TM.SettmColumnName(Me.LabelControl1, "")
        Me.TM.SettmDataFormatString(Me.LabelControl1, "")
        Me.TM.SettmDefaultValue(Me.LabelControl1, "")
        Me.TM.SettmGroupBy(Me.LabelControl1, "")
        Me.TM.SettmHaving(Me.LabelControl1, "")
        Me.TM.SettmNullValue(Me.LabelControl1, "")
        Me.TM.SettmSelectExpression(Me.LabelControl1, "")
        '
        'pb_spremi
        '
        Me.pb_spremi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pb_spremi.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pb_spremi.Image = Global.LegalDocumentSign.My.Resources.Resources.save_16
        Me.pb_spremi.Location = New System.Drawing.Point(233, 219)
        Me.pb_spremi.Name = "pb_spremi"
        Me.pb_spremi.Size = New System.Drawing.Size(75, 23)
        Me.pb_spremi.TabIndex = 100
        Me.pb_spremi.Text = "Spremi"
        Me.TM.SettmBindableProperty(Me.pb_spremi, "")
        Me.TM.SettmColumnName(Me.pb_spremi, "")
        Me.TM.SettmDataFormatString(Me.pb_spremi, "")
        Me.TM.SettmDefaultValue(Me.pb_spremi, "")
        Me.TM.SettmGroupBy(Me.pb_spremi, "")
        Me.TM.SettmHaving(Me.pb_spremi, "")
        Me.TM.SettmNullValue(Me.pb_spremi, "")
        Me.TM.SettmSelectExpression(Me.pb_spremi, "")
        '
        'pb_exit
        '
        Me.pb_exit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pb_exit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pb_exit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.pb_exit.Location = New System.Drawing.Point(314, 219)
        Me.pb_exit.Name = "pb_exit"
        Me.pb_exit.Size = New System.Drawing.Size(75, 23)
        Me.pb_exit.TabIndex = 101
        Me.pb_exit.Text = "Izlaz"
        Me.TM.SettmBindableProperty(Me.pb_exit, "")
        Me.TM.SettmColumnName(Me.pb_exit, "")
        Me.TM.SettmDataFormatString(Me.pb_exit, "")
        Me.TM.SettmDefaultValue(Me.pb_exit, "")
        Me.TM.SettmGroupBy(Me.pb_exit, "")
        Me.TM.SettmHaving(Me.pb_exit, "")
        Me.TM.SettmNullValue(Me.pb_exit, "")
        Me.TM.SettmSelectExpression(Me.pb_exit, "")
        '
        'TM
        '
        Me.TM.Common = Nothing
        Me.TM.DefaultValues = Nothing
        Me.TM.PrimaryKey = "guid"
        Me.TM.PrimaryKeyFunction = Nothing
        Me.TM.PrimaryKeyType = ObdaBex.Database.Types.DatabaseLayerDBType.GUID
        Me.TM.PrimaryKeyValue = Nothing
        Me.TM.Query = Nothing
        Me.TM.TableViewName = "signer_group"
        '
        'Uvjet
        '
        Me.Uvjet.Location = New System.Drawing.Point(78, 35)
        Me.Uvjet.Name = "Uvjet"
        Me.Uvjet.Properties.MaxLength = 4000
        Me.Uvjet.Size = New System.Drawing.Size(310, 153)
        Me.Uvjet.TabIndex = 1
        Me.TM.SettmBindableProperty(Me.Uvjet, "")
        Me.TM.SettmColumnName(Me.Uvjet, "uvjet")
        Me.TM.SettmDataFormatString(Me.Uvjet, "")
        Me.TM.SettmDefaultValue(Me.Uvjet, "")
        Me.TM.SettmGroupBy(Me.Uvjet, "")
        Me.TM.SettmHaving(Me.Uvjet, "")
        Me.TM.SettmNullValue(Me.Uvjet, "")
        Me.TM.SettmSelectExpression(Me.Uvjet, "")
        Me.TM.SettmUseInInsert(Me.Uvjet, True)
        Me.TM.SettmUseInSelect(Me.Uvjet, True)
        Me.TM.SettmUseInUpdate(Me.Uvjet, True)
        '
        'frmGroup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.pb_exit
        Me.ClientSize = New System.Drawing.Size(401, 254)
        Me.ControlBox = False
        Me.Controls.Add(Me.Uvjet)
        Me.Controls.Add(Me.Naziv)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.pb_spremi)
        Me.Controls.Add(Me.pb_exit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGroup"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Grupa"
        Me.TM.SettmBindableProperty(Me, "")
        Me.TM.SettmColumnName(Me, "")
        Me.TM.SettmDataFormatString(Me, "")
        Me.TM.SettmDefaultValue(Me, "")
        Me.TM.SettmGroupBy(Me, "")
        Me.TM.SettmHaving(Me, "")
        Me.TM.SettmNullValue(Me, "")
        Me.TM.SettmSelectExpression(Me, "")
        CType(Me.Naziv.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Uvjet.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Naziv As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pb_spremi As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pb_exit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Uvjet As DevExpress.XtraEditors.MemoEdit
    Public WithEvents TM As ObdaBex.Database.TransactionManager
End Class
