''' <summary>
''' Lets the user pick a database server, enter credentials and sign in, closing the dialog with OK
''' on success. On load, server entries are read from an encrypted server.dat, decrypted into XML
''' and bound to the server list, and the last used server is reselected. Both the login button and
''' Enter in the password box go through CheckLogin. CheckLogin requires a selected server before
''' Login builds the shared Common connection, reads the config row to choose the file-system model,
''' and calls UserLogin to check the users table. Username, password, server and user id are written
''' into shared Config fields along the way.
''' </summary>
Public Class frmLogin
    Private DataServerList As New List(Of DatabaseServerViewModel)
    Private Sub GetServers()
        Dim filename As String = ""
        Dim filename1 As String = ""
        filename1 = IO.Path.Combine(My.Application.Info.DirectoryPath, "server.dat")
        ' The copy in the application folder takes precedence; the data-path copy is used only
        ' when none was found there. If neither file exists, the list stays empty.
        If IO.File.Exists(filename1) Then filename = filename1
        filename1 = IO.Path.Combine(Config.LegalApplicationDataPath, "server.dat")
        If filename = "" AndAlso IO.File.Exists(filename1) Then filename = filename1
        If filename <> "" Then
            Dim ServerEncrypted As String = IO.File.ReadAllText(filename)
            ' An empty file yields no servers. A decryption or XML failure throws and is reported
            ' by the catch in frmLogin_Load.
            If ServerEncrypted <> "" Then
                Dim DecryptedString As String = Functions.DecryptString(ServerEncrypted)
                Dim xDoc As New Xml.XmlDocument
                xDoc.LoadXml(DecryptedString)
                Dim xServer As DatabaseServerViewModel = Nothing
                ' Each connection element becomes one entry that keeps its full XML. A missing
                ' guid or name child makes SelectSingleNode return Nothing, and reading InnerText
                ' then throws.
                For Each ServerNode As Xml.XmlNode In xDoc.SelectNodes("connections/connection")
                    xServer = New DatabaseServerViewModel
                    xServer.XML = ServerNode.OuterXml
                    xServer.Id = ServerNode.SelectSingleNode("guid").InnerText
                    xServer.Name = ServerNode.SelectSingleNode("name").InnerText
                    DataServerList.Add(xServer)
                Next
            End If
        End If
    End Sub
    Private Sub pb_login_Click(sender As Object, e As EventArgs) Handles pb_login.Click
        CheckLogin()
    End Sub
    Private Sub CheckLogin()
        Try
            Dim SelectedServer As Object = ServerList.GetSelectedDataRow
            ' Login reads the selected row without a null check, so a missing selection has to be
            ' stopped here.
            If SelectedServer Is Nothing Then
                MsgBox("Odaberite server")
                Exit Sub
            End If
            ' Setting DialogResult closes the modal form only on success; after a failure the form
            ' stays open for another attempt.
            If Login() Then Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Functions.Message(ex, True)
        End Try
    End Sub

    Private Function Login() As Boolean
        Try
            ' The trimmed values are stored before validation, so Config holds the last attempt
            ' even when it fails. An empty field returns False without any message.
            Config.LoginUsername = Trim(Username.Text)
            Config.LoginPassword = Trim(Password.Text)
            If Config.LoginUsername = "" OrElse Config.LoginPassword = "" Then Return False

            Dim LoginError As String = ""
            Dim DBServer As DatabaseServerViewModel = ServerList.GetSelectedDataRow
            ' The last server is recorded before connecting, so it is updated even when the
            ' connection fails.
            Config.LastLoginServer = DBServer.Id
            ' Each attempt replaces Common with a new connection whose primary keys are GUIDs in a
            ' column named guid.
            Common = New ObdaBex.Database.DatabaseLayer(ObdaBex.Database.DatabaseLayer.eDatabaseType.SQLSERVER)
            Common.PrimaryKeyDBType = ObdaBex.Database.Types.DatabaseLayerDBType.GUID
            Common.PrimaryKeyName = "guid"
            Common.Connect(DBServer.ConnectionString)

            Dim rowCfg As DataRow = Common.GetDataRow("config", "", "")
            ' The SOLRIFEN settings apply only when the solrifen_type column exists and holds
            ' SOLRIFEN. Otherwise the server keeps its existing FileSystemModel.
            If Not rowCfg Is Nothing Then
                'SOLRIFEN settings
                If rowCfg.Table.Columns("solrifen_type") IsNot Nothing AndAlso ObdaBex.Functions.Functions.DBNullStr(rowCfg.Item("solrifen_type")) = "SOLRIFEN" Then
                    DBServer.FileSystemModel = FileSystemModelType.SOLRIFEN
                    DBServer.SOLRIFENServer = ObdaBex.Functions.Functions.DBNullStr(rowCfg.Item("solrifen_url"))
                    DBServer.SOLRIFENApplicationId = ObdaBex.Functions.Functions.DBNullStr(rowCfg.Item("solrifen_app_id"))
                    DBServer.SOLRIFENUsername = ObdaBex.Functions.Functions.DBNullStr(rowCfg.Item("solrifen_username"))
                    DBServer.SOLRIFENPassword = ObdaBex.Functions.Functions.DBNullStr(rowCfg.Item("solrifen_password"))
                End If
            End If
            Config.DatabaseServer = DBServer
            ' Initialization runs after Config.DatabaseServer is assigned, so it sees the settings
            ' just read.
            If Config.DatabaseServer.FileSystemModel = FileSystemModelType.SOLRIFEN Then
                'SOLRIFEN
                FileSystem.mdlFileSystem.InitializeSOLRIFEN()
            End If

            'provjeri login
            Dim LoginUserId As String = UserLogin(Config.LoginUsername, Config.LoginPassword, LoginError)
            ' UserLogin leaves LoginError empty when it catches an exception, because that
            ' exception was already reported. In that case no second message appears.
            If LoginUserId = "" Then
                If LoginError <> "" Then MsgBox(LoginError, MsgBoxStyle.Information)

                Return False
            End If
            Return True

        Catch ex As Exception
            Functions.Message(ex, True)
            Return False
        End Try
    End Function
    Private Function UserLogin(ByVal UserName As String, ByVal Password As String, Optional ByRef LoginError As String = "") As String
        Try
            If Trim(UserName) = "" OrElse Trim(Password) = "" Then
                LoginError = "Nepoznat korisnik / zaporka!"
                Return String.Empty
            End If
            Dim strSQL As String = ""
            ' Single quotes are removed from the name, which is then upper-cased to match
            ' UPPER(username). For example, o'brien becomes OBRIEN.
            strSQL = String.Format("SELECT guid, password, active FROM users WHERE UPPER(username)='{0}'", UCase(UserName.Replace("'", "")))
            Dim dtData As DataTable = Common.GetDataTable(strSQL)
            If dtData Is Nothing OrElse dtData.Rows.Count <= 0 Then
                LoginError = "Korisnik ne postoji!"
                Return String.Empty
            End If
            ' Only the first returned row is checked, both for the active flag and for the
            ' password.
            If Not ObdaBex.Functions.Functions.DBNullBool(dtData.Rows(0).Item("active")) Then
                LoginError = "Korisniku nije dozvoljen rad!"
                Return String.Empty
            End If
            ' The user name is found in any letter case; the password must match exactly.
            If Not dtData.Rows(0).Item("password").ToString.Equals(Password) Then
                LoginError = "Nepoznat korisnik / zaporka!"
                Return String.Empty
            End If
            ' A non-empty id is what Login treats as success.
            Config.LoginUserId = ObdaBex.Functions.Functions.DBNullStr(dtData.Rows(0).Item("guid"))
            Return Config.LoginUserId
        Catch ex As Exception
            Functions.Message(ex, True)
            Return String.Empty
        End Try
    End Function

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            GetServers()
            ServerList.Properties.DataSource = DataServerList
            If Not DataServerList Is Nothing AndAlso DataServerList.Count > 0 Then
                If Config.LastLoginServer <> "" Then
                    For Each DBServer As DatabaseServerViewModel In DataServerList
                        ' The Ids are compared case-insensitively. Setting EditValue to the
                        ' matching Id selects that entry in the list.
                        If DBServer.Id.ToUpper.Equals(Config.LastLoginServer.ToUpper) Then
                            ServerList.EditValue = DBServer.Id
                            Exit For
                        End If
                    Next
                End If
            End If

            If Config.LoginUsername <> "" Then
                Username.Text = Config.LoginUsername
                ' The form must be shown during Load before Focus can move to the password box.
                Me.Show()
                Password.Focus()
            End If

        Catch ex As Exception
            Functions.Message(ex, True)
        End Try
    End Sub

    Private Sub pb_settings_Click(sender As Object, e As EventArgs) Handles pb_settings.Click
        Functions.ShowSettings()

    End Sub

    Private Sub Password_KeyDown(sender As Object, e As KeyEventArgs) Handles Password.KeyDown
        If e.KeyCode = Keys.Enter Then
            CheckLogin()
        End If
    End Sub
End Class
