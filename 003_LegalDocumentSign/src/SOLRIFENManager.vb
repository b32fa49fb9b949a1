Imports SOLRIFEN.Helpers.NET
Imports Newtonsoft.Json
Imports System.IO

''' <summary>
''' SetParameters and then Initialize must run before any file or folder call, since those use
''' DMSapi, which Initialize creates. Every helper call also passes SOLRIFENClientData, which is set
''' only by the RequestToken branch of api_OnUploadEnded.
''' </summary>
Public Class SOLRIFENManager
   ''' <summary>
   ''' Declared WithEvents so that api_OnUploadEnded receives its OnUploadEnded events. It stays
   ''' Nothing until Initialize runs with both Url and ApplicationId set.
   ''' </summary>
   Private WithEvents DMSapi As SOLRIFEN.Helpers.NET.ApiHelper
   ''' <summary>
   ''' Nothing until a RequestToken response with a Guid arrives in api_OnUploadEnded.
   ''' </summary>
   Private SOLRIFENClientData As SOLRIFEN.Helpers.NET.ClientData = Nothing

   'api address, username and password, along with the application id
   Private Url As String = ""
   Private Username As String = ""
   Private Password As String = ""
   Private ApplicationId As String = ""

   'This field holds the physical path to the files directory
   Private _FilePath As String = ""

   'This field holds the parameters for the rest api
   Dim params As New Specialized.NameValueCollection

   ''' <summary>
   ''' Only stores the values; nothing connects until Initialize is called.
   ''' </summary>
   Public Sub SetParameters(ByVal Url As String, ByVal Username As String, ByVal Password As String, ByVal ApplicationId As String)
       Me.Url = Url
       Me.Username = Username
       Me.Password = Password
       Me.ApplicationId = ApplicationId
   End Sub

   Public Sub Initialize()
       ' With an empty Url or ApplicationId nothing happens and DMSapi stays Nothing, so later
       ' file calls throw NullReferenceException.
       If Url <> "" AndAlso ApplicationId <> "" Then
           Dim settings As New SOLRIFEN.Helpers.NET.SOLRIFENApiSettings
           settings.ApiRoot = DBNullStr(Url)
           DMSapi = New SOLRIFEN.Helpers.NET.ApiHelper(settings)
           DMSapi.AppID = ApplicationId
           ' Login returns a nullable Guid; no value means the login failed, and this is raised as
           ' an exception for the caller to show.
           Dim Id As Guid? = DMSapi.Login(Username, Password, HelperForDll.OwnerTypes.User)
           If Not Id.HasValue Then
               Throw New Exception("Pogrešan korisnik/lozinka/applicija za SOLRIFEN. Provjerite postavke.")
           End If
       End If
   End Sub

   Public Property FilePath As String
       Get
           Return _FilePath
       End Get
       Set(value As String)
           ' Appends a backslash when the value does not already end with one: "C:\docs" becomes
           ' "C:\docs\", and an empty value becomes "\".
           If Right(value, 1) <> "\" Then
               _FilePath = value & "\"
           Else
               _FilePath = value
           End If
       End Set
   End Property

   'determines whether the web service is alive or not
   Public Function Ping(Optional ReLoginIfDown As Boolean = True) As String
       ' Builds a fresh helper from Url alone, so Ping works before Initialize and without a
       ' login.
       Dim settings As New SOLRIFEN.Helpers.NET.SOLRIFENApiSettings
       settings.ApiRoot = DBNullStr(Url)
       Dim x As New SOLRIFEN.Helpers.NET.ApiHelper(settings)
       Return x.Ping()
   End Function

   'this method determines whther the folder exists
   Public Function DirectoryExists(ByVal path As String) As Boolean
       Return DMSapi.FolderExists(SOLRIFENClientData, path)
   End Function

   'Determines whether a file exists or not in the physiscal path
   Public Function FileExists(ByVal Path As String, ByVal FileName As String) As Boolean
       ' Any failure, including a missing connection, gives False, so False does not tell an
       ' absent file from an unreachable service.
       Try
           Return FileExists(CombinePath(Path, FileName))
       Catch
           Return False
       End Try
   End Function

   Public Function FileExists(ByVal FileName As String) As Boolean
       Try
           Return DMSapi.FileExists(SOLRIFENClientData, FileName)
       Catch
           Return False
       End Try
   End Function

   Public Function GetFile(ByVal Path As String, ByVal FileName As String) As Byte()
       Return DMSapi.DownloadFile(SOLRIFENClientData, CombinePath(Path, FileName))
   End Function

   Public Function ReadFile(ByVal FilePath As String) As Byte()
       Return DMSapi.DownloadFile(SOLRIFENClientData, FilePath)
   End Function

   Public Function FileUpload(ByVal Path As String, ByVal FileName As String, ByVal Content As Byte()) As Boolean
       Return DMSapi.UploadFile(SOLRIFENClientData, CombinePath(Path, FileName), Content)
   End Function

   Public Function FileRename(ByVal SourcePath As String, ByVal SourceFile As String, ByVal TargetFile As String) As Boolean
       ' Both names are joined to SourcePath, so a rename stays inside the same folder.
       Return DMSapi.RenameFile(SOLRIFENClientData, CombinePath(SourcePath, SourceFile), CombinePath(SourcePath, TargetFile))
   End Function

   Public Function FileCopy(ByVal SourcePath As String, ByVal SourceFile As String, ByVal TargetPath As String, ByVal TargetFile As String) As Boolean
       Return DMSapi.CopyFile(SOLRIFENClientData, CombinePath(SourcePath, SourceFile), CombinePath(TargetPath, TargetFile), True)
   End Function

   Public Function FileMove(ByVal SourcePath As String, ByVal SourceFile As String, ByVal TargetPath As String, ByVal TargetFile As String) As Boolean
       Return DMSapi.MoveFile(SOLRIFENClientData, CombinePath(SourcePath, SourceFile), CombinePath(TargetPath, TargetFile), False, True)
   End Function

   Public Function FileDelete(ByVal Path As String, ByVal FileName As String) As Boolean
       Return DMSapi.DeleteFile(SOLRIFENClientData, CombinePath(Path, FileName))
   End Function

   Public Function FileDelete(ByVal FileName As String) As Boolean
       Return DMSapi.DeleteFile(SOLRIFENClientData, FileName)
   End Function

   Public Function CreateDirectory(ByVal ParentDir As String, ByVal DirectoryName As String) As Boolean
       ' The create result is returned only when the folder was absent.
       If Not DMSapi.FolderExists(SOLRIFENClientData, CombinePath(ParentDir, DirectoryName)) Then
           Return DMSapi.CreateFolder(SOLRIFENClientData, CombinePath(ParentDir, DirectoryName))
       End If
       ' A folder that already exists is there as asked.
       Return True
   End Function

   Public Function DeleteDirectory(ByVal Path As String) As Boolean
       ' A missing folder returns False, the same as a failed delete.
       If DMSapi.FolderExists(SOLRIFENClientData, Path) Then
           Return DMSapi.DeleteFolder(SOLRIFENClientData, Path, False, True)
       Else
           Return False
       End If
   End Function

   ''' <summary>
   ''' Builds a tree. The root holds one node per folder under Path, each filled recursively by
   ''' BrowseDirectory2, and then, when IncludeFiles is set, the files directly in Path filtered by
   ''' FileExtension.
   ''' </summary>
   Public Function BrowseDirectory(ByVal Path As String, ByVal IncludeFiles As Boolean, ByVal FileExtension As String) As FileInformation

       Try

           'files stored in managed file system
           Dim rootFileInfo As New FileInformation
           Dim fileInfo As FileInformation = Nothing

           'folders on the service
           Dim folders = DMSapi.GetFolderList(SOLRIFENClientData, Path)
           'creates a list of folders
           For Each item In folders
               ' FullName holds the folder's path on the service; BrowseDirectory2 lists that
               ' folder's children with it.
               fileInfo = New FileInformation With {.Name = item.Name, .IsDirectory = True, .FullName = IO.Path.Combine(Path, item.Name)}
               'includes files in folders?
               BrowseDirectory2(fileInfo, IncludeFiles, FileExtension)
               rootFileInfo.Add(fileInfo)
           Next
           'files on the service
           If IncludeFiles Then
               Dim files = DMSapi.GetFilesList(SOLRIFENClientData, Path, FileExtension)

               For Each item In files
                   'creates a list of files on the service, and includes it with the list  of managed files 
                   Dim relpath As String = System.IO.Path.Combine(item.FullPath, item.Name)
                   ' Root-level files keep two paths: FullName from the item's reported FullPath
                   ' plus its name, and RelativePath from the requested Path plus its name.
                   Dim relativePath As String = System.IO.Path.Combine(Path, item.Name)
                   fileInfo = New FileInformation With {.Name = item.Name, .RelativePath = relativePath, .FullName = relpath, .CreatedDate = item.CreationTime, .IsDirectory = False}
                   rootFileInfo.Add(fileInfo)
               Next
           End If

           Return rootFileInfo

       Catch ex As Exception
           ' Failures are rethrown with an empty message and the original as InnerException, so
           ' Message in Functions shows the inner message on its own line.
           Throw New Exception("", ex)

       End Try

   End Function

   ''' <summary>
   ''' Depth-first recursion: each folder costs one folder-list call, plus one file-list call when
   ''' IncludeFiles is set. Files at this level get only Name, CreatedDate and IsDirectory, without
   ''' FullName or RelativePath.
   ''' </summary>
   Private Sub BrowseDirectory2(ByVal ParentItem As FileInformation, ByVal IncludeFiles As Boolean, ByVal FileExtension As String)

       Try

           Dim fileInfo As FileInformation = Nothing
           'folders on the service
           Dim subfolders = DMSapi.GetFolderList(SOLRIFENClientData, ParentItem.FullName)

           'creates a list of folders
           For Each item In subfolders
               fileInfo = New FileInformation With {.Name = item.Name, .IsDirectory = True, .FullName = IO.Path.Combine(ParentItem.FullName, item.Name)}
               'includes files in folders?
               BrowseDirectory2(fileInfo, IncludeFiles, FileExtension)
               ' A child node is added only after its own subtree has been filled.
               ParentItem.Add(fileInfo)

           Next

           'files on the service
           If IncludeFiles Then
               Dim files = DMSapi.GetFilesList(SOLRIFENClientData, ParentItem.FullName, FileExtension)

               For Each item In files
                   'creates a list of files on the service, and includes it with the list  of managed files 
                   fileInfo = New FileInformation With {.Name = item.Name, .CreatedDate = item.CreationTime, .IsDirectory = False}
                   ParentItem.Add(fileInfo)
               Next

           End If

       Catch ex As Exception
           ' Each recursion level wraps the error again, so for deep folders the original
           ' exception lies several InnerException levels down.
           Throw New Exception("", ex)

       End Try

   End Sub

   Public Function GetFileThumbnail(ByVal Path As String, ByVal FileName As String, Optional ByVal Width As Integer = 100, Optional ByVal Height As Integer = 100) As Byte()
       ' Always returns Nothing, so callers get no thumbnail bytes.
       Return Nothing
   End Function

   ''' <summary>
   ''' Lists only the files directly in Path into a flat FileInformation; with GetFileContent set,
   ''' each file costs one extra download call.
   ''' </summary>
   Public Function FileBrowse(ByVal Path As String, ByVal FileExtension As String, ByVal GetFileContent As Boolean) As FileInformation
       Dim extension As String = ""
       If FileExtension = "" Then
       Else
           extension = FileExtension.Replace(".", "")
       End If
       
       Dim mainItem As New FileInformation
       Dim files = DMSapi.GetFilesList(SOLRIFENClientData, Path, FileExtension)
       ' A Nothing listing returns Nothing, while an empty listing returns an empty mainItem, so
       ' callers must handle both.
       If files Is Nothing Then Return Nothing
       Dim item As FileInformation = Nothing

       For Each file In files

           item = New FileInformation With {
               .Name = file.Name,
               .Size = file.Size,
               .LastAccess = file.LastAccessTime,
               .CreatedDate = file.CreationTime,
               .LastModified = file.LastWriteTime,
               .FileType = file.Extension,
               .FileLocation = Path,
               .Extension = file.Extension,
               .RelativePath = Path
               }

           If GetFileContent Then item.FileContent = DMSapi.DownloadFile(SOLRIFENClientData, CombinePath(Path, file.Name))
           mainItem.Add(item)
       Next
     
       Return mainItem
   End Function

   Public Function FileContent(ByVal FilePath As String, ByVal FileName As String) As FileInformation

       ' With an empty FilePath, FileName is taken as a full path and split: "docs\a.pdf" gives
       ' FilePath "docs" and FileName "a.pdf".
       If FilePath = "" Then
           FilePath = Path.GetDirectoryName(FileName)
           FileName = Path.GetFileName(FileName)
       End If

       Dim file = DMSapi.GetFileInfo(SOLRIFENClientData, CombinePath(FilePath, FileName))
       ' Returns Nothing when the info lookup finds no file; otherwise the content is fetched by a
       ' second, separate download call.
       If file Is Nothing Then Return Nothing
       Dim item As FileInformation
       item = New FileInformation With {
           .Name = file.Name,
           .Size = file.Size,
           .LastAccess = file.LastAccessTime,
           .CreatedDate = file.CreationTime,
           .LastModified = file.LastWriteTime,
           .FileType = file.Extension,
           .FileLocation = FilePath,
           .FileContent = DMSapi.DownloadFile(SOLRIFENClientData, CombinePath(FilePath, FileName)),
           .Extension = file.Extension,
           .RelativePath = FilePath
           }

       Return item

   End Function

   Private Function CombinePath(ByVal Path As String, ByVal FileName As String) As String
       ' Path.Combine rules apply: when FileName is rooted, for example starting with "\", Path is
       ' dropped and FileName is used alone.
       Return IO.Path.Combine(Path, FileName)
   End Function

   'gets a copy of the global parameters
   Private Function GetParams() As Specialized.NameValueCollection
       ' Returns the shared params instance itself, so a caller's changes affect the field.
       Return params
   End Function

   'gets the client data
   Private Function GetClientData() As SOLRIFEN.Helpers.NET.ClientData
       Dim p As Specialized.NameValueCollection
       p = GetParams()
       If p("clientID") Is Nothing Then
       End If

       ' After a RequestToken response, params holds only the token entry, so ClientData is built
       ' from that alone.
       Return New SOLRIFEN.Helpers.NET.ClientData(p)

   End Function

   Private Sub api_OnUploadEnded(sender As Object, e As WebRequestArgs) Handles DMSapi.OnUploadEnded
       'just checks whether the upload/delete/rename/copy/move was sucessfull or not
       If e.Error Is Nothing Then
           If e.Response Is Nothing Then Return
           Try
               Dim fileDetails = System.Text.Encoding.UTF8.GetString(e.Content)
               Dim result As FileResult
               Dim id As Guid?
               ' e.Method must name a Methods member; any other text makes Enum.Parse throw, and
               ' that error is shown by the handler below.
               Select Case CType([Enum].Parse(GetType(Methods), e.Method), Methods)

                   Case Methods.MoveFile, Methods.CopyFile
                       result = JsonConvert.DeserializeObject(Of FileResult)(fileDetails)
                   Case Methods.UploadFile
                   Case Methods.RequestToken
                       ' The response body is JSON for a nullable Guid; a JSON null leaves id
                       ' empty, and params and the client data stay unchanged.
                       id = JsonConvert.DeserializeObject(Of Guid?)(fileDetails)
                       If id.HasValue Then
                           'get the client id and store it in our params
                           params.Clear()
                           params.Add("token", id.ToString)
                           SOLRIFENClientData = GetClientData()
                       End If
                   Case Else
               End Select

           Catch ex As Exception
               ' Parse and decode failures are shown in a box instead of escaping the event
               ' handler.
               MsgBox("tu sam " & ex.Message)

           End Try
       End If
   End Sub


End Class
