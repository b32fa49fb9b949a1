' Settings dialog that copies values from Variables.Config into its editors on load and writes
' them back on save. Two browse buttons share GetFolder to fill the file and signed-file directory
' boxes, and changing the working mode enables or disables the folder panel.
Imports ObdaBex.Functions
Imports DevExpress.XtraEditors

Public Class frmSettings
    Private Sub pb_directory_Click(sender As Object, e As EventArgs) Handles pb_directory.Click
        Try

            Dim Folder = GetFolder()

            ' VB treats Nothing as equal to an empty string here, so a cancelled dialog leaves the
            ' text box unchanged.
            If Folder = Nothing Then
                Return
            End If

            FileDirectory.Text = Folder

        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub

    Private Function GetFolder() As String
        Try

            Dim fbd As New FolderBrowserDialog
            Dim Result As DialogResult
            fbd.Description = "Odaberite direktorij"
            fbd.ShowNewFolderButton = True
            Result = fbd.ShowDialog

            If Result = DialogResult.OK Then
                Return fbd.SelectedPath
            End If

            ' Any result other than OK, such as cancel, yields an empty string.
            Return String.Empty
        Catch ex As Exception
            Message(ex, True)
            Return String.Empty
        End Try
    End Function

    Private Sub pb_signed_directory_Click(sender As Object, e As EventArgs) Handles pb_signed_directory.Click
        Try

            Dim Folder = GetFolder()

            If Folder = Nothing Then
                Return
            End If

            SignedDirectory.Text = Folder

        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            With Variables.Config
                ' The mode is shown as text; saving converts it back with
                ' SetWorkingModeFromString.
                WorkingMode.EditValue = Variables.Config.GetWorkingModeString()
                FileDirectory.Text = .FileDirectory
                SignedDirectory.Text = .SignedDirectory
                CryptoAlgo.EditValue = .CryptoAlgo
            End With
        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub

    Private Sub pb_spremi_Click(sender As Object, e As EventArgs) Handles pb_spremi.Click
        Try
            With Variables.Config
                .SetWorkingModeFromString(WorkingMode.EditValue.ToString)
                .FileDirectory = FileDirectory.Text
                .SignedDirectory = SignedDirectory.Text
                .CryptoAlgo = CryptoAlgo.EditValue.ToString
                ' Set last, so the form closes with OK only after every assignment succeeded.
                Me.DialogResult = DialogResult.OK
            End With
        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub

    Private Sub WorkingMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles WorkingMode.SelectedIndexChanged
        Try
            ' CBool turns a mode value of zero into False, disabling the folder panel; any nonzero
            ' mode enables it.
            FolderPanel.Enabled = CBool(Variables.Config.GetWorkingModeFromString(WorkingMode.EditValue.ToString))

        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub
End Class
