''' <summary>
''' Lets the user edit a group's name, source directory and signed-file directory. Setting Group
''' copies its three values into the text boxes. The two folder buttons share one folder picker, and
''' each fills its own directory box. Save writes the boxes back into the held group and sets the
''' dialog result to OK, so the caller reads the edited values from Group afterwards. Each handler
''' passes exceptions to Functions.Message.
''' </summary>
Public Class frmFileGroup

    Dim _Group As GroupViewModel

    Public Property Group As GroupViewModel
        Get
            Return _Group
        End Get
        Set(value As GroupViewModel)
            _Group = value
            ' With Nothing, the boxes keep their previous text.
            If Not _Group Is Nothing Then
                Naziv.Text = _Group.naziv
                FileDirectory.Text = _Group.FileDirectory
                SignedDirectory.Text = _Group.SignedDirectory
            End If
        End Set
    End Property

    Private Sub pb_directory_Click(sender As Object, e As EventArgs) Handles pb_directory.Click
        Try
            Dim folder As String = GetFolder()
            ' An empty result means the picker was cancelled, so the current path stays unchanged.
            If folder = "" Then Exit Sub
            FileDirectory.Text = folder
        Catch ex As Exception
            Functions.Message(ex, True)
        End Try
    End Sub

    Private Function GetFolder() As String
        Try
            Dim oFolder As New FolderBrowserDialog With {.Description = "Odaberite direktorij", .ShowNewFolderButton = True}
            ' Any result other than OK becomes an empty string, which both callers treat as no
            ' choice.
            If oFolder.ShowDialog <> DialogResult.OK Then Return String.Empty
            Return oFolder.SelectedPath
        Catch ex As Exception
            Functions.Message(ex, True)
            Return String.Empty
        End Try
    End Function

    Private Sub pb_signed_directory_Click(sender As Object, e As EventArgs) Handles pb_signed_directory.Click
        Try
            Dim folder As String = GetFolder()
            If folder = "" Then Exit Sub
            SignedDirectory.Text = folder
        Catch ex As Exception
            Functions.Message(ex, True)
        End Try
    End Sub

    Private Sub pb_spremi_Click(sender As Object, e As EventArgs) Handles pb_spremi.Click
        Try
            ' Trim makes a name of only spaces count as empty. The user is sent back to the field,
            ' and nothing is saved.
            If Trim(Naziv.Text) = "" Then
                MsgBox("Odredite naziv", vbInformation)
                Naziv.Focus()
                Exit Sub
            End If

            ' The directory boxes are copied exactly as they stand. Only the name is checked.
            _Group.naziv = Naziv.Text
            _Group.FileDirectory = FileDirectory.Text
            _Group.SignedDirectory = SignedDirectory.Text

            ' Setting DialogResult ends a dialog shown with ShowDialog, and the caller receives
            ' OK.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Functions.Message(ex, True)
        End Try
    End Sub

    Private Sub frmFileGroup_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
