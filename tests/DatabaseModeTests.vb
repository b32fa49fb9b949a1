Imports System.Security.Cryptography
Imports ObdaBex.Database
Imports LegalDocumentSign

''' <summary>Working mode L against the SQL Server and SOLRIFEN stand-ins, through the program's forms.</summary>
Public Class DatabaseModeTests
    Implements IClassFixture(Of SolrifenServerFixture)

    ''' <summary>
    ''' Through IClassFixture, one SOLRIFEN server serves every test in the class. Db, Storage and
    ''' ServerId are new for each test instance.
    ''' </summary>
    Private ReadOnly Solrifen As SolrifenServerFixture
    ''' <summary>
    ''' The schema and sample.sql are reloaded for each test, so rows that one test adds or signs
    ''' never reach the next.
    ''' </summary>
    Private ReadOnly Db As DatabaseLayer = DatabaseFixture.LoadSample()
    ''' <summary>
    ''' Storage is the document root. It goes into server.dat as the connection path and into the
    ''' server model as FilePath.
    ''' </summary>
    Private ReadOnly Storage As String = Path.Combine(NewHome(), "lp")
    ''' <summary>
    ''' The same id is written into server.dat and later chosen in the login server list, which
    ''' links the two.
    ''' </summary>
    Private ReadOnly ServerId As String = Guid.NewGuid().ToString()

    Public Sub New(solrifen As SolrifenServerFixture)
        Me.Solrifen = solrifen
        ' The file-system storage starts with spisi/ugovor.txt and predmeti/tuzba.txt. For
        ' SOLRIFEN, the document test uploads the same files itself.
        Directory.CreateDirectory(Path.Combine(Storage, "spisi"))
        Directory.CreateDirectory(Path.Combine(Storage, "predmeti"))
        File.WriteAllText(Path.Combine(Storage, "spisi", "ugovor.txt"), "ugovor")
        File.WriteAllText(Path.Combine(Storage, "predmeti", "tuzba.txt"), "tužba")
        ' Every config row is pointed at the fixture's server URL and application id, so the
        ' program reads SOLRIFEN settings from the database.
        Db.ExecuteSQL("UPDATE config SET solrifen_url = @url, solrifen_app_id = @app", DatabaseFixture.Values("@url", solrifen.Url, "@app", SolrifenServerFixture.AppId))
    End Sub

    ''' <summary>server.dat in the shared data folder, encrypted as the program reads it.</summary>
    Private Sub WriteServerDat()
        Dim xml = "<connections><connection><guid>" & ServerId & "</guid><name>Stand-in</name><server>" &
                  DatabaseFixture.ConnectionString.Split(";"c)(0).Substring("Data Source=".Length) &
                  "</server><username>lds</username><password>lds</password><catalog>odvjetnik</catalog><path>" & Storage & "</path></connection></connections>"
        ' The program's own DES key and IV from Variables are used, so the Base64 text written
        ' below decrypts in the program's own server.dat reader.
        Dim des As New DESCryptoServiceProvider With {.Key = Convert.FromBase64String(Variables.sCryptoKey), .IV = Convert.FromBase64String(Variables.sCryptoIV)}
        Dim plain = Text.Encoding.UTF8.GetBytes(xml)
        ' A ConfigViewModel is built only for its LegalApplicationDataPath. Its constructor
        ' creates that folder, so the write has somewhere to go.
        Dim folder = New ConfigViewModel().LegalApplicationDataPath
        File.WriteAllText(Path.Combine(folder, "server.dat"), Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)))
    End Sub

    ''' <summary>The program as a good login leaves it, with the storage chosen.</summary>
    Private Sub LoggedIn(model As Variables.FileSystemModelType)
        ' Config is set directly instead of being loaded from signsettings.xml, with
        ' LegalProfessionalMode and SHA-1 as a saved setup would give.
        Variables.Config = New ConfigViewModel With {.WorkingMode = Variables.WorkingModeType.LegalProfessionalMode, .LoadingSet = True, .CryptoAlgo = "SHA-1"}
        Variables.Config.DatabaseServer = New DatabaseServerViewModel With {
            .FilePath = Storage, .FileSystemModel = model, .SOLRIFENServer = Solrifen.Url,
            .SOLRIFENApplicationId = SolrifenServerFixture.AppId, .SOLRIFENUsername = "signer", .SOLRIFENPassword = "tajna"}
        ' Common is a separate connection to the same database as Db. Rows that either one writes
        ' outside a transaction are seen by the other.
        Variables.Common = DatabaseFixture.Connect()
        ' InitializeSOLRIFEN reads Config.DatabaseServer, so it must run after the server model is
        ' set. The login test shows that it throws when the credentials are wrong.
        FileSystem.mdlFileSystem.InitializeSOLRIFEN()
    End Sub

    ''' <summary>The column's values in the rows the document list shows.</summary>
    Private Shared Function Listed(main As MainForm, column As String) As IEnumerable(Of String)
        ' Rows are read by grid index from 0 to RowCount - 1. The result follows the grid's order
        ' and leaves out rows the grid does not show.
        Return Enumerable.Range(0, main.DocumentView.RowCount).Select(Function(i) CStr(main.DocumentView.GetDataRow(i)(column)))
    End Function

    Private Sub LoginAs(f As frmLogin, user As String, password As String)
        ' The form is filled in and the login button clicked as a user would, so the form's own
        ' checks and message boxes run.
        f.Username.Text = user
        f.Password.Text = password
        f.pb_login.PerformClick()
    End Sub

    <Fact>
    Public Sub Login_RefusesBadUsersThenOpensTheMainWindowOnSolrifen()
        NewHome()
        WriteServerDat()
        ' With solrifen_type set to SOLRIFEN, the main window reports SOLRIFEN as its storage
        ' after login.
        Db.ExecuteSQL("UPDATE config SET solrifen_type = @type", DatabaseFixture.Values("@type", "SOLRIFEN"))
        ' Main is run with a scripted order of windows. The settings form comes first, then the
        ' login window, which is shown again after each refused attempt.
        Drive(AddressOf LegalDocumentSign.Functions.Main,
              Form(Of frmSettings)(Sub(f)
                                       f.WorkingMode.EditValue = "L"
                                       f.CryptoAlgo.EditValue = "SHA-1"
                                       f.pb_spremi.PerformClick()
                                   End Sub),
              Form(Of frmLogin)(Sub(f)
                                    f.ServerList.EditValue = ServerId
                                    ' An empty password leaves the login window open with
                                    ' DialogResult still None, and the script expects no message
                                    ' box.
                                    LoginAs(f, "signer", "")
                                    Assert.Equal(DialogResult.None, f.DialogResult)
                                    ' An unknown user, an inactive user, a wrong password and a
                                    ' password in the wrong case are each refused with their own
                                    ' message. "Signer" with the right password is accepted, so
                                    ' the user name check ignores case but the password check does
                                    ' not.
                                    LoginAs(f, "nema", "tajna")
                                End Sub),
              Answer(DialogResult.OK, Sub(text) Assert.Equal("Korisnik ne postoji!", text)),
              Form(Of frmLogin)(Sub(f) LoginAs(f, "neaktivan", "tajna")),
              Answer(DialogResult.OK, Sub(text) Assert.Equal("Korisniku nije dozvoljen rad!", text)),
              Form(Of frmLogin)(Sub(f) LoginAs(f, "signer", "kriva")),
              Answer(DialogResult.OK, Sub(text) Assert.Equal("Nepoznat korisnik / zaporka!", text)),
              Form(Of frmLogin)(Sub(f) LoginAs(f, "Signer", "TAJNA")),
              Answer(DialogResult.OK, Sub(text) Assert.Equal("Nepoznat korisnik / zaporka!", text)),
              Form(Of frmLogin)(Sub(f) LoginAs(f, "Signer", "tajna")),
              Form(Of MainForm)(Sub(f)
                                    ' The caption comes from solrifen_type, and "Parnični" is the
                                    ' group that the sample data puts first in the navigator.
                                    Assert.Equal("SOLRIFEN", f.Static_FileSystem.Caption)
                                    Assert.Equal("Parnični", f.ONav.SelectedItem.Text)
                                    f.Close()
                                End Sub))
        Assert.NotNull(Variables.SOLRIFEN)
        ' Login leaves a working SOLRIFEN manager that can create a folder at the storage root.
        Assert.True(Variables.SOLRIFEN.CreateDirectory("", "prijava"))
        ' When the password in the server model is changed and SOLRIFEN is initialized again, the
        ' error message starts with the credentials text.
        Variables.Config.DatabaseServer.SOLRIFENPassword = "kriva"
        Assert.StartsWith("Pogrešan korisnik/lozinka/applicija za SOLRIFEN", Assert.ThrowsAny(Of Exception)(AddressOf FileSystem.mdlFileSystem.InitializeSOLRIFEN).Message)

        ' The next start offers the last server and user.
        Drive(AddressOf LegalDocumentSign.Functions.Main,
              Form(Of frmLogin)(Sub(f)
                                    ' The second run goes straight to login because the first run
                                    ' saved its settings. It offers the last server and the user
                                    ' name in the case typed, "Signer".
                                    Assert.Equal(ServerId, f.ServerList.EditValue)
                                    Assert.Equal("Signer", f.Username.Text)
                                    f.Close()
                                End Sub))
    End Sub

    <Fact>
    Public Sub Groups_AddEditDeleteThroughTheGroupForm()
        ' File-system storage is used here, since groups live only in the database.
        LoggedIn(Variables.FileSystemModelType.FILESYSTEM)
        Using main As New MainForm
            main.Show()
            ' The sample data holds one group.
            Assert.Equal(1, main.GroupView.RowCount)
            Drive(AddressOf main.menu_group_add.PerformClick,
                  Form(Of frmGroup)(Sub(f)
                                        f.Naziv.Text = "Radni"
                                        f.Uvjet.Text = "spis LIKE 'R-%'"
                                        f.pb_spremi.PerformClick()
                                    End Sub))
            Assert.Equal(2, main.GroupView.RowCount)
            Dim row = main.GroupView.GetDataRow(main.GroupView.FocusedRowHandle)
            Assert.Equal("Radni", row("naziv"))
            Assert.Equal(2, main.ONav.Items.Count)

            ' The edit command works on the selected rows, so the selection is narrowed to the
            ' focused row alone.
            main.GroupView.ClearSelection()
            main.GroupView.SelectRow(main.GroupView.FocusedRowHandle)
            Drive(AddressOf main.menu_group_edit.PerformClick,
                  Form(Of frmGroup)(Sub(f)
                                        Assert.Equal("spis LIKE 'R-%'", f.Uvjet.Text)
                                        f.Naziv.Text = "Radni sporovi"
                                        f.pb_spremi.PerformClick()
                                    End Sub))
            ' The row is found by its unchanged condition because its name has changed. The grid's
            ' DataRow shows the new name too, without a refresh.
            Assert.Equal("Radni sporovi", Db.GetSingleValue("SELECT naziv FROM signer_group WHERE uvjet = @uvjet", DatabaseFixture.Values("@uvjet", "spis LIKE 'R-%'")))
            Assert.Equal("Radni sporovi", row("naziv"))

            ' The delete asks for confirmation. Answering Yes removes the group from the table and
            ' from the navigator.
            Drive(AddressOf main.menu_group_delete.PerformClick, Answer(DialogResult.Yes))
            Assert.Equal(1, Db.GetRowCount("signer_group"))
            Assert.Equal(1, main.ONav.Items.Count)
            ' A row inserted straight into the database only appears in the grid after the refresh
            ' command.
            Db.ExecuteSQL("INSERT INTO signer_group (naziv, uvjet) VALUES (@naziv, @uvjet)", DatabaseFixture.Values("@naziv", "Svi", "@uvjet", "1=1"))
            main.menu_group_refresh.PerformClick()
            Assert.Equal(2, main.GroupView.RowCount)
        End Using
    End Sub

    <Theory>
    <InlineData(Variables.FileSystemModelType.FILESYSTEM, "LP Folder")>
    <InlineData(Variables.FileSystemModelType.SOLRIFEN, "SOLRIFEN")>
    Public Sub Documents_ListedSignedUploadedAndRecorded(model As Variables.FileSystemModelType, storageName As String)
        ' Each storage model runs once, and the expected caption names it: "LP Folder" or
        ' "SOLRIFEN".
        LoggedIn(model)
        ' Two more Files rows to sign, the first one's file missing from storage.
        File.WriteAllText(Path.Combine(Storage, "spisi", "novi.txt"), "novi")
        ' Both rows are marked for signing under the same parent. novi.txt has a file in spisi,
        ' nema.txt has none.
        For Each name In {"nema.txt", "novi.txt"}
            Db.ExecuteSQL("INSERT INTO Files (parent_guid, folder, filename, for_sign) VALUES (@parent_guid, @folder, @filename, @for_sign)",
                          DatabaseFixture.Values("@parent_guid", "11111111-0000-0000-0000-000000000002", "@folder", "spisi", "@filename", name, "@for_sign", 1))
        Next
        If model = Variables.FileSystemModelType.SOLRIFEN Then
            ' The SOLRIFEN storage starts empty, so the files that exist on disk are uploaded
            ' under the same folders and names.
            Variables.SOLRIFEN.FileUpload("spisi", "ugovor.txt", File.ReadAllBytes(Path.Combine(Storage, "spisi", "ugovor.txt")))
            Variables.SOLRIFEN.FileUpload("spisi", "novi.txt", File.ReadAllBytes(Path.Combine(Storage, "spisi", "novi.txt")))
            Variables.SOLRIFEN.FileUpload("predmeti", "tuzba.txt", File.ReadAllBytes(Path.Combine(Storage, "predmeti", "tuzba.txt")))
        End If
        Using main As New MainForm
            main.Show()
            Assert.Equal(storageName, main.Static_FileSystem.Caption)
            ' P-1/24 comes from the service queue and the three R-7/24 rows are Files rows, which
            ' the group condition does not filter.
            Assert.Equal({"P-1/24", "R-7/24", "R-7/24", "R-7/24"}, Listed(main, "spis"))

            ' The current group's condition narrows the service queue, not the Files rows.
            Dim group = CType(main.ONav.SelectedItem.Tag, GroupViewModel)
            ' The group object is the navigator item's Tag. Changing Uvjet affects the next
            ' refresh without being saved.
            group.Uvjet = "spis LIKE 'X-%'"
            main.menu_list_refresh.PerformClick()
            Assert.Equal({"R-7/24", "R-7/24", "R-7/24"}, Listed(main, "spis"))
            ' Restoring P-% brings P-1/24 back before signing, so the batch has four documents.
            group.Uvjet = "spis LIKE 'P-%'"
            main.menu_list_refresh.PerformClick()

            ' The missing document stays listed; the rest of the batch is uploaded and recorded.
            Drive(AddressOf main.menu_list_sign_all.PerformClick)
            ' After signing all, only the row whose file is missing is still listed. Its file_name
            ' is shown as folder\name.
            Assert.Equal({"spisi\nema.txt"}, Listed(main, "file_name"))
        End Using
        ' Signing records one SIGN property with value_bit 1 and one SIGNED_FILE property. Two
        ' Files rows get for_sign cleared, signed set and a signed date.
        Assert.Equal(1, Db.GetRowCount("PropertyList", "property_name = @name AND value_bit = @value_bit", DatabaseFixture.Values("@name", "SIGN", "@value_bit", 1)))
        Assert.Equal(1, Db.GetRowCount("PropertyList", "property_name = @name", DatabaseFixture.Values("@name", "SIGNED_FILE")))
        Assert.Equal(2, Db.GetRowCount("Files", "for_sign = @no AND signed = @yes AND signed_date IS NOT NULL", DatabaseFixture.Values("@no", 0, "@yes", 1)))
        ' value_char of SIGNED_FILE holds the signed file's path relative to the storage root, and
        ' the file is read from the active storage.
        Dim signedName = CStr(Db.GetSingleValue("SELECT value_char FROM PropertyList WHERE property_name = @name", DatabaseFixture.Values("@name", "SIGNED_FILE")))
        Dim signed = If(model = Variables.FileSystemModelType.SOLRIFEN, Variables.SOLRIFEN.ReadFile(signedName), File.ReadAllBytes(Path.Combine(Storage, signedName)))
        ' The signed file begins with the six bytes of the original "ugovor" and has more data
        ' after them.
        Assert.Equal("ugovor", Text.Encoding.UTF8.GetString(signed, 0, 6))
        Assert.True(signed.Length > 6)
    End Sub

    <Theory>
    <InlineData(Variables.FileSystemModelType.FILESYSTEM)>
    <InlineData(Variables.FileSystemModelType.SOLRIFEN)>
    Public Sub FileStorage_FilesAndFoldersOnEitherStorage(model As Variables.FileSystemModelType)
        ' The same calls run on both storages, so these assertions are the behaviour both back
        ' ends must share.
        LoggedIn(model)
        ' "punomoć" is 8 bytes in UTF-8 because ć takes two, which checks that non-ASCII content
        ' comes back byte for byte.
        Dim bytes = Text.Encoding.UTF8.GetBytes("punomoć")
        ' With Nothing and an empty parent, arhiva is created at the storage root.
        Assert.True(FileSystem.mdlFileSystem.CreateDirectory(Nothing, "", "arhiva"))
        Assert.True(FileSystem.mdlFileSystem.DirectoryExists("arhiva"))
        Assert.True(FileSystem.mdlFileSystem.FileUpload("arhiva", "a.txt", bytes))
        Assert.True(FileSystem.mdlFileSystem.FileExists("arhiva", "a.txt"))
        Assert.False(FileSystem.mdlFileSystem.FileExists("arhiva", "nema.txt"))
        Assert.Equal(bytes, FileSystem.mdlFileSystem.FileContent("arhiva", "a.txt").FileContent)
        Assert.Equal(bytes, FileSystem.mdlFileSystem.GetFile("arhiva", "a.txt"))
        ' An empty folder name means the storage root for uploads and reads.
        Assert.True(FileSystem.mdlFileSystem.FileUpload("", "korijen.txt", bytes))
        Assert.Equal(bytes, FileSystem.mdlFileSystem.FileContent("", "korijen.txt").FileContent)

        ' Copy, rename and move are chained, so c.txt ends up in spisi and a.txt is the only file
        ' left in arhiva.
        Assert.True(FileSystem.mdlFileSystem.FileCopy("arhiva", "a.txt", "arhiva", "b.txt"))
        Assert.True(FileSystem.mdlFileSystem.FileRename("arhiva", "b.txt", "c.txt"))
        Assert.True(FileSystem.mdlFileSystem.FileMove("arhiva", "c.txt", "spisi", "c.txt", Nothing))
        ' The True argument makes FileBrowse fill FileContent, which the next line compares.
        Assert.Equal({"a.txt"}, FileSystem.mdlFileSystem.FileBrowse("arhiva", "txt", True).Select(Function(f) f.Name))
        Assert.Equal(bytes, FileSystem.mdlFileSystem.FileBrowse("spisi", "txt", True).Single(Function(f) f.Name = "c.txt").FileContent)
        ' BrowseDirectory returns a tree. A directory entry is itself the list of its children, so
        ' Select runs on the arhiva entry directly.
        Dim tree = FileSystem.mdlFileSystem.BrowseDirectory("", True, "")
        Assert.Equal({"a.txt"}, tree.Single(Function(f) f.Name = "arhiva").Select(Function(f) f.Name))

        ' Open and save documents: a local copy to open, and a save that does not overwrite.
        Assert.Equal(bytes, File.ReadAllBytes(FileSystem.mdlFileSystem.Open_Document("arhiva", "a.txt", OpenProcess:=False)))
        ' GetFileStream returns the same bytes as a memory stream.
        Assert.Equal(bytes, FileSystem.mdlFileSystem.GetFileStream("arhiva", "a.txt").ToArray())
        ' Saving without Overwrite over an existing name returns the text "True" and stores the
        ' data as a1.txt, with a number added before the extension.
        Assert.Equal("True", FileSystem.mdlFileSystem.SaveFileToDirectory(bytes, "arhiva", "a.txt"))
        Assert.True(FileSystem.mdlFileSystem.FileExists("arhiva", "a1.txt"))
        Dim other = Text.Encoding.UTF8.GetBytes("opoziv")
        ' With Overwrite the data replaces a.txt, and no further numbered copy is made.
        Assert.Equal("True", FileSystem.mdlFileSystem.SaveFileToDirectory(other, "arhiva", "a.txt", Overwrite:=True))
        Assert.Equal(other, FileSystem.mdlFileSystem.GetFile("arhiva", "a.txt"))
        Assert.False(FileSystem.mdlFileSystem.FileExists("arhiva", "a2.txt"))

        Assert.True(FileSystem.mdlFileSystem.FileDelete("arhiva", "a.txt", Nothing))
        Assert.False(FileSystem.mdlFileSystem.FileExists("arhiva", "a.txt"))
        ' DeleteFiles takes paths in folder\name form, relative to the storage root.
        Assert.True(FileSystem.mdlFileSystem.DeleteFiles({"spisi\c.txt"}))
        Assert.False(FileSystem.mdlFileSystem.FileExists("spisi", "c.txt"))
        ' arhiva still holds a1.txt at this point, so DeleteDirectory removes a folder that is not
        ' empty.
        Assert.True(FileSystem.mdlFileSystem.DeleteDirectory("arhiva", Nothing))
        Assert.False(FileSystem.mdlFileSystem.DirectoryExists("arhiva"))
    End Sub

End Class
