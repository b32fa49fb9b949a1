' A dialog for editing the per-control settings that a TransactionManager keeps for one control.
' Load reads each setting through the Gettm methods into the editors. The save button writes every
' editor back through the matching Settm methods and closes with OK. When no control is given, the
' editors are disabled and only pb_izlaz stays usable. The formatting combo is bound to a small
' DataTable of DataFormatting values.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class frmTransactionManagerProperty
	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub
	''' <summary>
	''' Load decides whether editing is enabled from C, and reads from TM only when C is set.
	''' </summary>
	Public Sub New(TM As TransactionManager, C As Control)
		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

		_TM = TM
		_Control = C
	End Sub
	Private _TM As TransactionManager = Nothing
	Private _Control As Control = Nothing

	''' <summary>
	''' Every field is written back, changed or not; setting DialogResult closes a modally shown
	''' form with OK.
	''' </summary>
	Private Sub pb_spremi_Click(sender As Object, e As EventArgs) Handles pb_spremi.Click
		With _TM
			.SettmBindableProperty(_Control, txtBindableProperty.Text)
			.SettmDataFormatString(_Control, txtDataFormatString.Text)
			' SelectedValue is the id column of the chosen row, which holds a DataFormatting
			' value.
			.SettmDataFormatting(_Control, txtDataFormatting.SelectedValue)

			.SettmSelectExpression(_Control, txtSelectExpression.Text)
			.SettmGroupBy(_Control, txtGroupBy.Text)
			.SettmHaving(_Control, txtHaving.Text)
			.SettmColumnName(_Control, txtColumnName.Text)
			.SettmNullValue(_Control, txtNullValue.Text)
			.SettmDefaultValue(_Control, txtDefaultValue.Text)
			.SettmUseInInsert(_Control, txtUseInInsert.Checked)
			.SettmUseInSelect(_Control, txtUseInSelect.Checked)
			.SettmUseInUpdate(_Control, txtUseInUpdate.Checked)
		End With
		Me.DialogResult = Windows.Forms.DialogResult.OK
	End Sub

	Private Sub frmTransactionManagerProperty_Load(sender As Object, e As EventArgs) Handles Me.Load
		' Each row pairs a DataFormatting value, stored as Int16, with the name shown in the
		' combo.
		Dim tvFormat As New DataTable
		Dim tvFormatRow(1) As Object
		tvFormat.Columns.Add("id", GetType(Int16))
		tvFormat.Columns.Add("naziv", GetType(String))

		tvFormatRow(0) = TransactionManager.DataFormatting.None
		tvFormatRow(1) = "None"
		tvFormat.Rows.Add(tvFormatRow)
		tvFormatRow(0) = TransactionManager.DataFormatting.DateTime
		tvFormatRow(1) = "DateTime"
		tvFormat.Rows.Add(tvFormatRow)
		tvFormatRow(0) = TransactionManager.DataFormatting.Numeric
		tvFormatRow(1) = "Numeric"
		tvFormat.Rows.Add(tvFormatRow)
		tvFormatRow(0) = TransactionManager.DataFormatting.Boolean
		tvFormatRow(1) = "Boolean"
		tvFormat.Rows.Add(tvFormatRow)
		tvFormatRow(0) = TransactionManager.DataFormatting.Guid
		tvFormatRow(1) = "Guid"
		tvFormat.Rows.Add(tvFormatRow)

		With Me.txtDataFormatting
			.ValueMember = "id"
			.DisplayMember = "naziv"
			.DataSource = tvFormat
			' Selecting index 0 makes None the default until a stored value replaces it below.
			.SelectedIndex = 0
		End With
		If _Control Is Nothing Then
			' Only the form's top-level controls are visited, so controls inside a container
			' follow their parent's Enabled state.
			For Each QC As Windows.Forms.Control In Me.Controls
				If QC IsNot pb_izlaz Then QC.Enabled = False
			Next
		Else
			lblControl.Text = _Control.Name
			lblControlType.Text = _Control.GetType.ToString
			With _TM
				txtBindableProperty.Text = .GettmBindableProperty(_Control)
				txtDataFormatString.Text = .GettmDataFormatString(_Control)
				' The stored value is matched against the id column of the bound table.
				txtDataFormatting.SelectedValue = .GettmDataFormatting(_Control)
				txtSelectExpression.Text = .GettmSelectExpression(_Control)
				txtGroupBy.Text = .GettmGroupBy(_Control)
				txtHaving.Text = .GettmHaving(_Control)
				txtColumnName.Text = .GettmColumnName(_Control)
				txtNullValue.Text = .GettmNullValue(_Control)
				txtDefaultValue.Text = .GettmDefaultValue(_Control)
				txtUseInInsert.Checked = .GettmUseInInsert(_Control)
				txtUseInSelect.Checked = .GettmUseInSelect(_Control)
				txtUseInUpdate.Checked = .GettmUseInUpdate(_Control)
			End With
		End If
	End Sub

	''' <summary>
	''' Only the three checkboxes change here; nothing reaches _TM until pb_spremi is clicked.
	''' </summary>
	Private Sub pb_check_all_Click(sender As Object, e As EventArgs) Handles pb_check_all.Click
		With Me
			.txtUseInSelect.Checked = True
			.txtUseInUpdate.Checked = True
			.txtUseInInsert.Checked = True
		End With
	End Sub
End Class
