Imports System.Collections.Specialized
Imports SOLRIFEN.Helpers.NET
Imports SOLRIFEN.Helpers.NET.HelperForDll

''' <summary>Starts the SOLRIFEN stand-in on this machine for the tests that use it.</summary>
Public Class SolrifenServerFixture
    Implements IDisposable

    Public Const AppId As String = "ldsign"
    Public ReadOnly Url As String
    ''' <summary>
    ''' A fresh folder under the temp path, so each fixture's store starts empty.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "solrifen-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Server As SOLRIFENServer.Server

    Public Sub New()
        ' The port is drawn from 18000 to 19999. Whether it is free is not checked.
        Dim port = 18000 + New Random().Next(2000)
        Url = "http://127.0.0.1:" & port & "/"
        ' The server knows one user for application AppId. The tests log in with that name and
        ' password.
        Server = New SOLRIFENServer.Server(port, Root, AppId, New Dictionary(Of String, String) From {{"signer", "tajna"}})
        Server.Start()
    End Sub

    ''' <summary>
    ''' xUnit disposes the fixture once, after the last test of the class, which stops the server.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub
End Class

''' <summary>
''' As a class fixture, one server and one store are shared by all tests here, so files written by
''' one test remain for the others.
''' </summary>
Public Class SolrifenTests
    Implements IClassFixture(Of SolrifenServerFixture)

    Private ReadOnly Fixture As SolrifenServerFixture

    Public Sub New(fixture As SolrifenServerFixture)
        Me.Fixture = fixture
    End Sub

    ''' <summary>
    ''' Each call builds a fresh helper against the fixture's URL. AppID is set after construction.
    ''' </summary>
    Private Function NewApi(appId As String) As ApiHelper
        Return New ApiHelper(New SOLRIFENApiSettings With {.ApiRoot = Fixture.Url}) With {.AppID = appId}
    End Function

    <Fact>
    Public Sub Login_RefusesUnknownUserOrApplicationAndReportsTheToken()
        ' A wrong password and an unknown application both end in Nothing rather than an
        ' exception.
        Assert.Null(NewApi(SolrifenServerFixture.AppId).Login("signer", "kriva", OwnerTypes.User))
        Assert.Null(NewApi("drugi").Login("signer", "tajna", OwnerTypes.User))

        Dim api = NewApi(SolrifenServerFixture.AppId)
        Dim reported As WebRequestArgs = Nothing
        ' OnUploadEnded also fires for login. It reports the method "RequestToken" and the raw
        ' reply, which is the token as a quoted JSON string.
        AddHandler api.OnUploadEnded, Sub(s, e) reported = e
        Dim token = api.Login("signer", "tajna", OwnerTypes.User)
        Assert.True(token.HasValue)
        Assert.Equal("RequestToken", reported.Method)
        Assert.Equal("""" & token.Value.ToString() & """", Text.Encoding.UTF8.GetString(reported.Content))

        ' A token the server never issued is refused with ApiException code Unauthorized.
        Dim ex = Assert.Throws(Of ApiException)(Function() api.FileExists(New ClientData(New NameValueCollection From {{"token", Guid.NewGuid().ToString()}}), "a.txt"))
        Assert.Equal(ApiExceptionCode.Unauthorized, ex.ErrorCode)
    End Sub

    <Fact>
    Public Sub FileOperations_WorkOnTheStore()
        Dim api = NewApi(SolrifenServerFixture.AppId)
        ' The token travels in ClientData under the key "token". Login's Nullable result is turned
        ' into text by ToString.
        Dim data As New ClientData(New NameValueCollection From {{"token", api.Login("signer", "tajna", OwnerTypes.User).ToString()}})
        Dim bytes As Byte() = {1, 2, 3, 250}

        ' Uploading with "\" and downloading with "/" reach the same file, so both separators are
        ' accepted.
        Assert.True(api.UploadFile(data, "spisi\ugovor.pdf", bytes))
        Assert.Equal(bytes, api.DownloadFile(data, "spisi/ugovor.pdf"))
        Assert.True(api.FolderExists(data, "spisi"))
        Assert.Equal({"spisi"}, api.GetFolderList(data, "").Select(Function(f) f.Name))

        ' Copying into "kopije", which does not exist yet, succeeds. Folders in a target path need
        ' not exist beforehand.
        Assert.True(api.CopyFile(data, "spisi/ugovor.pdf", "kopije/ugovor.pdf", True))
        Assert.True(api.RenameFile(data, "kopije/ugovor.pdf", "kopije/ugovor2.pdf"))
        Assert.False(api.FileExists(data, "kopije/ugovor.pdf"))
        ' With the fourth argument False, moving onto an existing file throws. The next move
        ' creates the nested "arhiva/2024" path.
        Assert.Throws(Of ApiException)(Function() api.MoveFile(data, "spisi/ugovor.pdf", "kopije/ugovor2.pdf", False, True))
        Assert.True(api.MoveFile(data, "spisi/ugovor.pdf", "arhiva/2024/ugovor.pdf", False, True))

        Dim info = api.GetFileInfo(data, "arhiva/2024/ugovor.pdf")
        Assert.Equal(4L, info.Size)
        Assert.Equal(".pdf", info.Extension)
        ' GetFileInfo returns Nothing for a missing file, whereas DownloadFile throws for one.
        Assert.Null(api.GetFileInfo(data, "spisi/ugovor.pdf"))
        ' The extension filter is given without a dot. "doc" matches nothing in a folder holding
        ' only a .pdf.
        Assert.Equal({"ugovor2.pdf"}, api.GetFilesList(data, "kopije", "pdf").Select(Function(f) f.Name))
        Assert.Empty(api.GetFilesList(data, "kopije", "doc"))

        Assert.True(api.DeleteFile(data, "kopije/ugovor2.pdf"))
        Assert.Throws(Of ApiException)(Function() api.DownloadFile(data, "kopije/ugovor2.pdf"))
        ' With the third argument True, deleting the non-empty "arhiva" throws. With False it
        ' removes the folder and its contents.
        Assert.Throws(Of ApiException)(Function() api.DeleteFolder(data, "arhiva", True, True))
        Assert.True(api.DeleteFolder(data, "arhiva", False, True))
        Assert.False(api.FolderExists(data, "arhiva"))
    End Sub

End Class
