' Saves the form's entry once both the name and condition fields hold non-blank text, then closes
' the dialog with OK.
Imports DevExpress.XtraEditors
Imports ObdaBex.Database
Imports ObdaBex.Functions

Public Class frmGroup

    Private Sub pb_spremi_Click(sender As Object, e As EventArgs) Handles pb_spremi.Click
        Try
            If Trim(Naziv.Text) = "" OrElse Trim(Uvjet.Text) = "" Then
                MsgBox("Odredite naziv i uvjet.", MsgBoxStyle.Information)
            Else
                TM.Command(TransactionManager.CommandType.Command_Save)
                ' This line runs only if the save call returns without throwing, so a failed save
                ' shows the error and leaves the dialog open.
                Me.DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            Functions.Message(ex, True)
        End Try
    End Sub

End Class
