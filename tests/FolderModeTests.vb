Imports LegalDocumentSign

''' <summary>The folder-mode jobs, through the program's own forms as Main joins them.</summary>
Public Class FolderModeTests

    ''' <summary>
    ''' Each test instance gets its own empty temp folder, and NewHome also sets XDG_CONFIG_HOME to
    ''' it before the paths below are built from it.
    ''' </summary>
    Private ReadOnly Home As String = NewHome()
    Private ReadOnly Docs As String = Path.Combine(Home, "docs")
    Private ReadOnly Signed As String = Path.Combine(Home, "signed")

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this setup runs before each one. Only Docs is
    ''' created here; Signed is left for the program to handle.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Docs)
        ' Variables.Config is shared program state. Replacing it here means each test starts in
        ' folder mode with SHA-256, whatever an earlier test saved.
        Variables.Config = New ConfigViewModel With {.WorkingMode = Variables.WorkingModeType.FolderMode, .LoadingSet = True,
                                                     .FileDirectory = Docs, .SignedDirectory = Signed, .CryptoAlgo = "SHA-256"}
        ' Removing the group file means every test starts with no groups. File.Delete does not
        ' throw when the file is absent, which is the case in a fresh home.
        File.Delete(Path.Combine(Variables.Config.ApplicationSettingsDataPath, "settings.dat"))
    End Sub

    <Fact>
    Public Sub Settings_AskedOnFirstStartThenReadBack()
        ' Drive runs Main while the steps act on the windows it opens, in order. In a fresh home
        ' the settings form is expected first, then the main window.
        Drive(AddressOf LegalDocumentSign.Functions.Main,
              Form(Of frmSettings)(Sub(f)
                                       f.WorkingMode.EditValue = "F"
                                       Assert.True(f.FolderPanel.Enabled)
                                       f.FileDirectory.Text = Docs
                                       f.SignedDirectory.Text = Signed
                                       ' This algorithm differs from the SHA-256 preset, so the
                                       ' caption and the read-back below can only pass if the
                                       ' form's saved value is used.
                                       f.CryptoAlgo.EditValue = "SHA-2"
                                       f.pb_spremi.PerformClick()
                                   End Sub),
              Form(Of MainForm)(Sub(f)
                                    Assert.Equal("Algoritam: SHA-2", f.Static_Algoritam.Caption)
                                    ' Main returns only once the main window closes. Without this,
                                    ' Drive's action would never finish.
                                    f.Close()
                                End Sub))

        ' A new ConfigViewModel is expected to load what the settings form wrote, independent of
        ' the Variables.Config object set up in the constructor.
        Dim back As New ConfigViewModel
        Assert.True(back.LoadingSet)
        Assert.Equal(Variables.WorkingModeType.FolderMode, back.WorkingMode)
        Assert.Equal(Docs, back.FileDirectory)
        Assert.Equal(Signed, back.SignedDirectory)
        Assert.Equal("SHA-2", back.CryptoAlgo)

        ' The next start goes straight to the main window.
        Drive(AddressOf LegalDocumentSign.Functions.Main, Form(Of MainForm)(Sub(f) f.Close()))
    End Sub

    <Fact>
    Public Sub Groups_AddEditDeleteRefreshAndPanel()
        Using main As New MainForm
            main.Show()
            ' Saving with an empty name shows the message box "Odredite naziv". Answering OK
            ' leaves frmFileGroup open, so the third step finds the same form and fills it in.
            Drive(AddressOf main.menu_group_add.PerformClick,
                  Form(Of frmFileGroup)(Sub(f) f.pb_spremi.PerformClick()),
                  Answer(DialogResult.OK, Sub(text) Assert.Equal("Odredite naziv", text)),
                  Form(Of frmFileGroup)(Sub(f)
                                            f.Naziv.Text = "Ugovori"
                                            f.FileDirectory.Text = Docs
                                            f.SignedDirectory.Text = Signed
                                            f.pb_spremi.PerformClick()
                                        End Sub))
            ' The group file holds one line per group: name, source folder and signed folder,
            ' separated by "|".
            Assert.Equal({"Ugovori|" & Docs & "|" & Signed}, File.ReadAllLines(Path.Combine(Variables.Config.ApplicationSettingsDataPath, "settings.dat")))
            Assert.Equal(1, main.GroupView.RowCount)
            Assert.Equal("Ugovori", main.ONav.SelectedItem.Text)

            ' Edit works on the selected grid row, so a row must be selected first. The form opens
            ' with the stored name.
            main.GroupView.SelectRow(0)
            Drive(AddressOf main.menu_group_edit.PerformClick,
                  Form(Of frmFileGroup)(Sub(f)
                                            Assert.Equal("Ugovori", f.Naziv.Text)
                                            f.Naziv.Text = "Punomoći"
                                            f.pb_spremi.PerformClick()
                                        End Sub))
            Assert.Equal("Punomoći", main.ONav.Items(0).Text)

            ' The line is written to the file behind the form's back. The count of 2 after refresh
            ' shows that refresh re-reads the file.
            File.AppendAllLines(Path.Combine(Variables.Config.ApplicationSettingsDataPath, "settings.dat"), {"Tužbe|" & Docs & "|" & Signed})
            main.menu_group_refresh.PerformClick()
            Assert.Equal(2, main.GroupView.RowCount)

            ' Clearing first makes row 0 ("Punomoći") the only selected row. Deleting it after
            ' answering Yes leaves just the "Tužbe" line in the file.
            main.GroupView.ClearSelection()
            main.GroupView.SelectRow(0)
            Drive(AddressOf main.menu_group_delete.PerformClick, Answer(DialogResult.Yes))
            Assert.Equal({"Tužbe|" & Docs & "|" & Signed}, File.ReadAllLines(Path.Combine(Variables.Config.ApplicationSettingsDataPath, "settings.dat")))
            Assert.Equal(1, main.GroupView.RowCount)
            Assert.Equal("Tužbe", main.ONav.SelectedItem.Text)

            ' The split starts with only Panel1 shown. Each click on the group button switches
            ' between Both and Panel1.
            Assert.Equal(DevExpress.XtraEditors.SplitPanelVisibility.Panel1, main.SplitCtrl.PanelVisibility)
            main.pb_grupa_on_off.PerformClick()
            Assert.Equal(DevExpress.XtraEditors.SplitPanelVisibility.Both, main.SplitCtrl.PanelVisibility)
            main.pb_grupa_on_off.PerformClick()
            Assert.Equal(DevExpress.XtraEditors.SplitPanelVisibility.Panel1, main.SplitCtrl.PanelVisibility)
        End Using
    End Sub

    <Fact>
    Public Sub Documents_ListedAndSignedIntoTheSignedFolder()
        ' Both files exist before Show, so the document list and the "Dokumenata: 2" caption come
        ' from loading at startup.
        File.WriteAllText(Path.Combine(Docs, "a.pdf"), "ugovor A")
        File.WriteAllText(Path.Combine(Docs, "b.pdf"), "ugovor B")
        Using main As New MainForm
            main.Show()
            Assert.Equal(2, main.DocumentView.RowCount)
            Assert.Equal("Dokumenata: 2", main.Static_Info.Caption)
            Assert.Equal("Lokalni folderi", main.Static_FileSystem.Caption)
            Assert.Equal("Algoritam: SHA-256", main.Static_Algoritam.Caption)

            ' The name is taken from row 0 rather than assumed, since the test does not rely on
            ' the grid's sort order.
            Dim first = Path.GetFileName(CStr(main.DocumentView.GetDataRow(0)("file_name")))
            main.DocumentView.ClearSelection()
            main.DocumentView.SelectRow(0)
            main.menu_list_sign_selected.PerformClick()
            ' Signing moves the file out of Docs. StartsWith only requires the signed file to
            ' begin with the original text, so content added after it still passes.
            Assert.False(File.Exists(Path.Combine(Docs, first)))
            Assert.StartsWith("ugovor", File.ReadAllText(Path.Combine(Signed, first)))
            Assert.Equal(1, main.DocumentView.RowCount)

            ' Sign-all takes the one remaining file, leaving Docs empty, both files in Signed, and
            ' the caption at 0.
            main.menu_list_sign_all.PerformClick()
            Assert.Empty(Directory.GetFiles(Docs))
            Assert.Equal(2, Directory.GetFiles(Signed).Length)
            Assert.Equal("Dokumenata: 0", main.Static_Info.Caption)
        End Using
    End Sub

    <Fact>
    Public Sub Documents_MissingFolderIsReported()
        ' Pointing the source at a folder that does not exist makes Show report it in a message
        ' box, whose text is checked. Show does not throw.
        Variables.Config.FileDirectory = Path.Combine(Home, "nema")
        Dim main As New MainForm
        Drive(AddressOf main.Show, Answer(DialogResult.OK, Sub(text) Assert.Equal("Folder " & Variables.Config.FileDirectory & " ne postoji.", text)))
        ' Disposed by hand because the form is created outside a Using block.
        main.Dispose()
    End Sub

End Class
