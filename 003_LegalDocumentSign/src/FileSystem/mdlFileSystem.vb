' Routes the application's file and folder operations to one of two stores, chosen on every call
' by Variables.Config.DatabaseServer.FileSystemModel: the local disk under the configured
' FilePath, or the Variables.SOLRIFEN object. In FILESYSTEM mode each primitive composes a folder
' and name, roots the result through GeneratePath and calls System.IO. Otherwise it passes its raw
' arguments to the matching SOLRIFEN member. Higher-level helpers build on these primitives: they
' pick a free name with CheckFileExistance or SOLRIFENCheckFileExistance, write bytes, or fetch
' content through FileContent and copy it into a temp or user-data file. Most primitives rethrow
' failures wrapped in a new Exception, while the user-facing helpers report through Message and
' return an empty result.
Imports System.IO
Imports SOLRIFEN.Helpers

Namespace FileSystem

    Public Module mdlFileSystem
        Sub InitializeSOLRIFEN()
            ' Variables.SOLRIFEN is created only in SOLRIFEN mode. Every SOLRIFEN branch in this module assumes
            ' this ran first.
            If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.SOLRIFEN) Then
                Variables.SOLRIFEN = New SOLRIFENManager

                ' SetParameters runs before Initialize, so the manager already holds the server,
                ' credentials and application id from the same DatabaseServer config when it
                ' starts.
                Variables.SOLRIFEN.SetParameters(Variables.Config.DatabaseServer.SOLRIFENServer, Variables.Config.DatabaseServer.SOLRIFENUsername,
                                        Variables.Config.DatabaseServer.SOLRIFENPassword, Variables.Config.DatabaseServer.SOLRIFENApplicationId)
                Variables.SOLRIFEN.Initialize()
            End If
        End Sub

#Region "Attributes"
        ''' <summary>
        ''' Read from the config on every access, so a changed FilePath takes effect on the next
        ''' call. Parameters named FilePath in ReadFile and SOLRIFENOpenFile hide this property
        ''' inside those methods.
        ''' </summary>
        Private ReadOnly Property FilePath As String
            Get
                Return Variables.Config.DatabaseServer.FilePath
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Roots a path under FilePath whatever the model is, unlike GeneratePath. Example:
        ''' FilePath "C:\Data", Path "\Cases\12\", FileName " a.pdf " gives "C:\Data\" +
        ''' "Cases\12\", the trailing backslash is dropped, and the trimmed name is appended, giving
        ''' "C:\Data\Cases\12\a.pdf". With an empty FilePath the root becomes "\", so "Cases" gives
        ''' "\Cases".
        ''' </summary>
        Public Function MakePathString(ByVal Path As String, Optional ByVal FileName As String = "") As String
            Dim sDatabaseFilePath As String = FilePath
            MakePathString = ""

            If Strings.Right(sDatabaseFilePath, 1) <> "\" Then
                sDatabaseFilePath = sDatabaseFilePath + "\"
            End If

            ' Only one leading backslash is removed, so the root and Path never join into a double
            ' separator in the common case.
            If Strings.Left(Path, 1) = "\" Then
                MakePathString = sDatabaseFilePath + Strings.Mid(Path, 2)
            Else
                MakePathString = sDatabaseFilePath + Path
            End If

            ' The trailing separator is dropped so that the result names a folder in the same form
            ' whether or not a file name follows.
            If Strings.Right(MakePathString, 1) = "\" Then
                MakePathString = Strings.Mid(MakePathString, 1, Len(MakePathString) - 1)
            End If

            If Strings.Trim(FileName) <> "" Then
                MakePathString = MakePathString + "\" + Strings.Trim(FileName)
            End If

        End Function

        ''' <summary>
        ''' With an empty FilePath the path is returned as given in every model, so a relative path
        ''' then resolves against the process working directory in System.IO calls.
        ''' </summary>
        Public Function GeneratePath(ByVal Path As String) As String
            If FilePath = "" Then
                Return Path
            Else
                ' Only the Classic model is rooted under FilePath. SOLRIFEN paths go through unchanged
                ' because the service resolves them.
                Select Case Variables.Config.DatabaseServer.FileSystemModel
                    ' Same steps as MakePathString without the file name. Example: FilePath
                    ' "D:\Store\" and Path "Docs\" give "D:\Store\Docs". An empty Path gives
                    ' "D:\Store", the root itself.
                    Case Variables.FileSystemModelType.FILESYSTEM
                        Dim sDatabaseFilePath As String = FilePath
                        Dim sFinalFilePath As String = ""

                        If Strings.Right(sDatabaseFilePath, 1) <> "\" Then
                            sDatabaseFilePath = sDatabaseFilePath + "\"
                        End If

                        If Strings.Left(Path, 1) = "\" Then
                            sFinalFilePath = sDatabaseFilePath + Strings.Mid(Path, 2)
                        Else
                            sFinalFilePath = sDatabaseFilePath + Path
                        End If

                        If Strings.Right(sFinalFilePath, 1) = "\" Then
                            sFinalFilePath = Strings.Mid(sFinalFilePath, 1, Len(sFinalFilePath) - 1)
                        End If

                        Return sFinalFilePath
                    Case Else
                        Return Path
                End Select
            End If
        End Function

        ''' <summary>
        ''' Unlike FileExists, exceptions from either backend are not caught here and reach the
        ''' caller unchanged.
        ''' </summary>
        Function DirectoryExists(path As String) As Boolean
            If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                Return New DirectoryInfo(GeneratePath(path)).Exists
            Else
                Return Variables.SOLRIFEN.DirectoryExists(path)
            End If
        End Function

        ''' <summary>
        ''' Any exception, such as illegal path characters or a failing service call, is reported as
        ''' False. Callers that loop until a name is free therefore stop at the first check that
        ''' fails.
        ''' </summary>
        Function FileExists(FolderPath As String, FileName As String) As Boolean
            Try
                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    ' Path.Combine returns FileName alone when FileName is rooted, so an absolute
                    ' name ignores FolderPath.
                    Return File.Exists(Path.Combine(GeneratePath(FolderPath), FileName))
                Else
                    Return Variables.SOLRIFEN.FileExists(FolderPath, FileName)
                End If
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The local branch joins the rooted folder and name with a single backslash and does not
        ''' check for existence first. A missing file fails inside ReadFile.
        ''' </summary>
        Public Function GetFile(ByVal Path As String, ByVal FileName As String) As Byte()
            ' In SOLRIFEN mode the file is read from the service.
            If Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.SOLRIFEN Then Return Variables.SOLRIFEN.GetFile(Path, FileName)
            Return ReadFile(GeneratePath(Path) + "\" + FileName)
        End Function

        ''' <summary>
        ''' Reads the whole file into one array sized from the stream length. An empty file gives
        ''' Length 0, and Dim FileBitArray(-1) yields a zero-length array, which is returned.
        ''' FileShare.Read lets other readers open the file while it is being read, but not writers.
        ''' </summary>
        Public Function ReadFile(ByVal FilePath As String) As Byte()
            Dim Fs As FileStream = Nothing
            Try
                Fs = File.Open(FilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim Length As Long = Fs.Length
                Dim FileBitArray(Length - 1) As Byte

                Fs.Read(FileBitArray, 0, Length)

                ' Closing here and again in Finally is harmless, because closing an already closed
                ' FileStream does nothing. The Finally covers the paths that throw before this
                ' point.
                Fs.Close()
                Fs.Dispose()

                Return FileBitArray
            Catch ex As Exception
                ' The new exception carries no message of its own, so the cause is only available
                ' through InnerException.
                Throw New Exception("", ex)
            Finally
                If Fs IsNot Nothing Then
                    Fs.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' FileMode.Create replaces an existing file of that name or creates a new one, but the
        ''' folder must already exist. FileName is appended after GeneratePath and is not rooted
        ''' again.
        ''' </summary>
        Public Function FileUpload(ByVal Path As String, ByVal FileName As String, ByVal Content() As Byte) As Boolean

            If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then

                Dim Fs As FileStream = Nothing
                Try
                    ' With an empty Path this resolves to the FilePath root itself, for example
                    ' "D:\Store" & "\" & "a.pdf".
                    Fs = File.Open(GeneratePath(Path) + "\" & FileName, FileMode.Create, FileAccess.Write)

                    Dim Count As Integer = Content.Length

                    Fs.Write(Content, 0, Count)

                    Fs.Flush()

                    Fs.Close()
                    Fs.Dispose()

                    Return True
                Catch ex As UnauthorizedAccessException
                    Throw New Exception("", ex)
                Catch ex As Exception
                    Throw New Exception("", ex)
                Finally
                    If Fs IsNot Nothing Then
                        Fs.Close()
                    End If
                End Try

            Else
                Return Variables.SOLRIFEN.FileUpload(Path, FileName, Content)
            End If
        End Function


#Region "Data transfer and modification"
        ''' <summary>
        ''' Renames within one folder. The target is composed from SourcePath plus TargetFile.
        ''' Example: SourcePath "Cases\7", SourceFile "a.pdf" and TargetFile "b.pdf" move
        ''' "Cases\7\a.pdf" to "Cases\7\b.pdf", each rooted through GeneratePath.
        ''' </summary>
        Public Function FileRename(ByVal SourcePath As String, ByVal SourceFile As String, ByVal TargetFile As String,
                                   Optional ByVal DocumentPersonId As Long? = Nothing) As Boolean
            Try

                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    Dim sSourceFile As String = ""
                    Dim sTargetFile As String = ""

                    ' With only a folder given, the folder string itself is treated as the full
                    ' source path, and with only a name the name is.
                    If SourcePath <> "" AndAlso SourceFile <> "" Then
                        sSourceFile = SourcePath + "\" + SourceFile
                    ElseIf SourcePath <> "" Then
                        sSourceFile = SourcePath
                    ElseIf SourceFile <> "" Then
                        sSourceFile = SourceFile
                    End If

                    ' When SourcePath is empty, TargetFile alone becomes the target. A SourcePath
                    ' without a TargetFile leaves the target empty, so the method returns False.
                    If SourcePath <> "" AndAlso TargetFile <> "" Then
                        sTargetFile = SourcePath + "\" + TargetFile
                    ElseIf TargetFile <> "" Then
                        sTargetFile = TargetFile
                    End If

                    If sTargetFile = "" OrElse sSourceFile = "" Then
                        Return False
                    End If


                    ' The two-argument File.Move throws when the destination already exists. That
                    ' error is wrapped by the handler below.
                    File.Move(GeneratePath(sSourceFile), GeneratePath(sTargetFile))
                Else
                    ' The target file folder path assumed to be source file path
                    Variables.SOLRIFEN.FileMove(SourcePath, SourceFile, SourcePath, TargetFile)
                End If

                Return True
            Catch ex As Exception
                Throw New Exception("", ex)
            End Try
        End Function

        ''' <summary>
        ''' Function responsible for making copies of files in both local file system and SOLRIFEN
        ''' </summary>
        ''' <param name="SourcePath">Fully qualified path representing sources path</param>
        ''' <param name="SourceFile">Fully qualified path representing sources file</param>
        ''' <param name="TargetPath">Fully qualified path representing target path</param>
        ''' <param name="TargetFile">Fully qualified path representing target file</param>
        Public Function FileCopy(ByVal SourcePath As String, ByVal SourceFile As String,
                                  ByVal TargetPath As String, ByVal TargetFile As String) As Boolean

            ' The local branch composes each side independently, as "folder\name", "folder" or
            ' "name", then roots both through GeneratePath. For example, "Cases\7" + "a.pdf"
            ' copied to "Archive" + "" gives target "<root>\Archive", treated as a file path.
            Try

                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    Dim sSourceFile As String = ""
                    Dim sTargetFile As String = ""

                    If SourcePath <> "" AndAlso SourceFile <> "" Then
                        sSourceFile = SourcePath + "\" + SourceFile
                    ElseIf SourcePath <> "" Then
                        sSourceFile = SourcePath
                    ElseIf SourceFile <> "" Then
                        sSourceFile = SourceFile
                    End If

                    If TargetPath <> "" AndAlso TargetFile <> "" Then
                        sTargetFile = TargetPath + "\" + TargetFile
                    ElseIf TargetPath <> "" Then
                        sTargetFile = TargetPath
                    ElseIf TargetFile <> "" Then
                        sTargetFile = TargetFile
                    End If

                    ' Empty composed paths give False rather than an exception, so callers must
                    ' check the result.
                    If sSourceFile = "" OrElse sTargetFile = "" Then
                        Return False
                    End If


                    ' The third argument makes File.Copy overwrite an existing target instead of
                    ' throwing.
                    File.Copy(GeneratePath(sSourceFile), GeneratePath(sTargetFile), True)
                Else
                    Variables.SOLRIFEN.FileCopy(SourcePath, SourceFile, TargetPath, TargetFile)
                End If

                Return True
            Catch ex As Exception
                Throw New Exception("", ex)
            End Try
        End Function

        ''' <summary>
        ''' Same path composition as FileCopy, but the source is removed. File.Move throws if the
        ''' destination exists, and that error surfaces wrapped.
        ''' </summary>
        Public Function FileMove(ByVal SourcePath As String, ByVal SourceFile As String,
                                 ByVal TargetPath As String, ByVal TargetFile As String, ByVal DocumentPersonId As Long?) As Boolean

            Try

                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    Dim sSourceFile As String = ""
                    Dim sTargetFile As String = ""

                    If SourcePath <> "" AndAlso SourceFile <> "" Then
                        sSourceFile = SourcePath + "\" + SourceFile
                    ElseIf SourcePath <> "" Then
                        sSourceFile = SourcePath
                    ElseIf SourceFile <> "" Then
                        sSourceFile = SourceFile
                    End If

                    If TargetPath <> "" AndAlso TargetFile <> "" Then
                        sTargetFile = TargetPath + "\" + TargetFile
                    ElseIf TargetPath <> "" Then
                        sTargetFile = TargetPath
                    ElseIf TargetFile <> "" Then
                        sTargetFile = TargetFile
                    End If

                    If sSourceFile = "" OrElse sTargetFile = "" Then
                        Return False
                    End If


                    File.Move(GeneratePath(sSourceFile), GeneratePath(sTargetFile))
                Else
                    Variables.SOLRIFEN.FileMove(SourcePath, SourceFile, TargetPath, TargetFile)
                End If

                Return True
            Catch ex As Exception
                Throw New Exception("", ex)
            End Try
        End Function

#End Region

#Region "File/Directory Management"
        ''' <summary>
        ''' Composes the target as in the copy and move methods and roots it through GeneratePath.
        ''' File.Delete does not treat a missing file as an error, so a missing file still returns
        ''' True. Failures are wrapped with a fixed message.
        ''' </summary>
        Function FileDelete(ByVal Path As String, ByVal FileName As String, ByVal DocumentPersonId As Long?) As Boolean
            Try

                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    Dim sSourceFile As String = ""

                    If Path <> "" AndAlso FileName <> "" Then
                        sSourceFile = Path + "\" + FileName
                    ElseIf Path <> "" Then
                        sSourceFile = Path
                    ElseIf FileName <> "" Then
                        sSourceFile = FileName
                    End If

                    File.Delete(GeneratePath(sSourceFile))
                Else
                    Variables.SOLRIFEN.FileDelete(Path, FileName)
                End If

                Return True
            Catch ex As Exception
                Throw New Exception("Greška prilikom brisanja datoteke.", ex)
            End Try
        End Function

        ''' <summary>
        ''' Each entry may name a file or a folder and is checked in that order. Entries matching
        ''' neither are skipped silently. Deletion stops at the first exception, and entries already
        ''' removed stay removed.
        ''' </summary>
        Function DeleteFiles(ByVal Files As String()) As Boolean
            Try

                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    ' The loop variable is named File and hides the System.IO.File type inside the
                    ' loop, which is why the calls below are fully qualified.
                    For Each File In Files
                        Dim sTargetPath As String = GeneratePath(File)

                        If System.IO.File.Exists(sTargetPath) Then
                            System.IO.File.Delete(sTargetPath)
                        ElseIf System.IO.Directory.Exists(sTargetPath) Then
                            ' Directory.Delete without the recursive flag removes only empty
                            ' folders. A non-empty one throws, and the error is wrapped below.
                            System.IO.Directory.Delete(sTargetPath)
                        End If
                    Next
                Else
                    For Each File In Files
                        If Variables.SOLRIFEN.FileExists(File) Then
                            Variables.SOLRIFEN.FileDelete(File)
                        ElseIf Variables.SOLRIFEN.DirectoryExists(File) Then
                            Variables.SOLRIFEN.DeleteDirectory(File)
                        End If
                    Next
                End If

                Return True
            Catch ex As Exception
                Throw New Exception("Greška prilikom brisanja datoteke.", ex)
            End Try
        End Function
        ''' <summary>
        ''' ParentDir is rooted through GeneratePath before DirectoryName is appended. Example:
        ''' ParentDir "Cases" and DirectoryName "7" give "&lt;root&gt;\Cases\7". Returns False only
        ''' when both are empty. The SOLRIFEN branch receives the raw strings.
        ''' </summary>
        Public Function CreateDirectory(ByVal DocumentPersonId As Long?, ByVal ParentDir As String, ByVal DirectoryName As String) As Boolean

            Try

                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    Dim sTargetPath As String = ""

                    If ParentDir <> "" AndAlso DirectoryName <> "" Then
                        sTargetPath = GeneratePath(ParentDir) + "\" + DirectoryName
                    ElseIf ParentDir <> "" Then
                        sTargetPath = GeneratePath(ParentDir)
                    ElseIf DirectoryName <> "" Then
                        sTargetPath = GeneratePath(DirectoryName)
                    End If

                    If sTargetPath = "" Then
                        Return False
                    Else
                        ' Directory.CreateDirectory also creates any missing intermediate folders,
                        ' so a deep new path needs only this one call.
                        If Not Directory.Exists(sTargetPath) Then
                            Directory.CreateDirectory(sTargetPath)
                        End If
                    End If
                Else
                    Variables.SOLRIFEN.CreateDirectory(ParentDir, DirectoryName)
                End If

                Return True
            Catch ex As Exception
                Throw New Exception("", ex)
            End Try
        End Function
        ''' <summary>
        ''' The local branch deletes recursively, with all contents, and returns False rather than
        ''' throwing when the folder is missing.
        ''' </summary>
        Function DeleteDirectory(ByVal Path As String, ByVal CaseId As Long?) As Boolean
            Try

                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    If Not Directory.Exists(GeneratePath(Path)) Then
                        Return False
                    Else
                        Directory.Delete(GeneratePath(Path), True)
                    End If
                Else
                    Variables.SOLRIFEN.DeleteDirectory(Path)
                End If

                Return True
            Catch ex As Exception
                Throw New Exception("", ex)
            End Try
        End Function

        ''' <summary>
        ''' Builds a tree. The returned FileInformation is a container whose children are the
        ''' top-level folders, each filled recursively by BrowseDirectory2 before being added,
        ''' followed by the top-level files when IncludeFiles is set.
        ''' </summary>
        Function BrowseDirectory(ByVal Path As String, ByVal IncludeFiles As Boolean, ByVal FileExtension As String) As FileInformation
            Try

                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    Dim FolderContent As New FileInformation

                    Dim sTargetFolderPath = GeneratePath(Path)
                    Dim DirectoryInfo As New DirectoryInfo(sTargetFolderPath)

                    Dim Folders = DirectoryInfo.GetDirectories()
                    Dim FileItem As FileInformation = Nothing

                    'Adding folders in the item collection
                    For Each Folder In Folders
                        FileItem = New FileInformation With {.Name = Folder.Name, .IsDirectory = True, .FullName = Folder.FullName}
                        ' Children are filled before the folder is added to its parent, so the
                        ' whole subtree is complete when FolderContent is returned.
                        BrowseDirectory2(FileItem, IncludeFiles, FileExtension)
                        FolderContent.Add(FileItem)
                    Next

                    If IncludeFiles Then
                        Dim Files As FileInfo() = Nothing

                        If FileExtension <> "" Then
                            ' FileExtension is used directly as a GetFiles search pattern, so
                            ' callers pass a pattern such as "*.pdf". FileBrowse, by contrast,
                            ' builds the pattern itself.
                            Files = DirectoryInfo.GetFiles(FileExtension)
                        Else
                            Files = DirectoryInfo.GetFiles()
                        End If

                        'Adding files in the item collection
                        For Each File In Files
                            ' FullName points into the physical folder, while RelativePath keeps
                            ' the caller's form. Example: Path "Cases\7" and file "a.pdf" give
                            ' RelativePath "Cases\7\a.pdf".
                            Dim sFullName As String = System.IO.Path.Combine(sTargetFolderPath, File.Name)
                            Dim sRelativePath As String = System.IO.Path.Combine(Path, File.Name)

                            FileItem = New FileInformation With {.Name = File.Name, .RelativePath = sRelativePath, .FullName = sFullName,
                              .CreatedDate = File.CreationTime, .IsDirectory = False}
                            FolderContent.Add(FileItem)
                        Next
                    End If

                    Return FolderContent
                End If

                ' Reached only when the model is not FILESYSTEM, because the local branch always
                ' returns first.
                Return Variables.SOLRIFEN.BrowseDirectory(Path, IncludeFiles, FileExtension)
            Catch ex As Exception
                Throw New Exception("", ex)
            End Try
        End Function

        ''' <summary>
        ''' Fills ParentItem from the physical folder at ParentItem.FullName, recursing once per
        ''' folder level. Nested file entries get only Name, CreatedDate and IsDirectory, with no
        ''' FullName or RelativePath. Each level wraps exceptions again, so a failure three levels
        ''' deep arrives nested three times under the outer wrapper.
        ''' </summary>
        Private Sub BrowseDirectory2(ByVal ParentItem As FileInformation, ByVal IncludeFiles As Boolean, ByVal FileExtension As String)
            Try
                Dim Folder As New DirectoryInfo(ParentItem.FullName)

                Dim Folders = Folder.GetDirectories()
                Dim FileItem As FileInformation = Nothing

                For Each Fold In Folders
                    FileItem = New FileInformation With {.Name = Fold.Name, .IsDirectory = True, .FullName = Fold.FullName}
                    BrowseDirectory2(FileItem, IncludeFiles, FileExtension)
                    ParentItem.Add(FileItem)
                Next

                If IncludeFiles Then
                    Dim Files As FileInfo() = Nothing

                    If FileExtension <> "" Then
                        Files = Folder.GetFiles(FileExtension)
                    Else
                        Files = Folder.GetFiles()
                    End If

                    For Each File In Files
                        FileItem = New FileInformation With {.Name = File.Name, .CreatedDate = File.CreationTime, .IsDirectory = False}
                        ParentItem.Add(FileItem)
                    Next

                End If
            Catch ex As Exception
                Throw New Exception("", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns a flat list of the files in one folder, optionally with their contents. The
        ''' extension is normalised by dropping dots and prefixing "*.", so ".pdf" and "pdf" both
        ''' give "*.pdf" and an empty value gives "*.*".
        ''' </summary>
        Function FileBrowse(ByVal Path As String, ByVal FileExtension As String, ByVal GetFileContent As Boolean) As FileInformation
            If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                Dim sExtension = ""

                If FileExtension = "" Then
                    sExtension = "*"
                Else
                    sExtension = FileExtension.Replace(".", "")
                End If

                Dim DirectoryInfo As New DirectoryInfo(GeneratePath(Path))
                Dim Files As FileInfo() = DirectoryInfo.GetFiles("*." & sExtension)
                Dim FileList As New FileInformation
                Dim FileItem As FileInformation = Nothing

                For Each File In Files
                    ' FileLocation holds the physical folder, while RelativePath keeps the
                    ' caller's Path unchanged for every entry.
                    FileItem = New FileInformation With {.Name = File.Name, .Size = File.Length, .LastAccess = File.LastAccessTime, .CreatedDate = File.CreationTime,
                                                        .LastModified = File.LastWriteTime, .FileType = File.Extension,
                                                        .FileLocation = File.DirectoryName, .Extension = File.Extension, .RelativePath = Path}

                    If GetFileContent Then
                        ' With GetFileContent set, every matching file is read fully into memory,
                        ' so memory use grows with the size of the folder.
                        FileItem.FileContent = ReadFile(GeneratePath(Path) + "\" + File.Name)
                    End If

                    FileList.Add(FileItem)
                Next

                Return FileList
            Else
                Return Variables.SOLRIFEN.FileBrowse(Path, FileExtension, GetFileContent)
            End If
        End Function
        ''' <summary>
        ''' Returns one file's metadata and bytes as a single FileInformation. FileName is passed to
        ''' GetFiles as a search pattern, and the first entry found supplies the metadata. The bytes
        ''' come from the rooted folder\name path composed below.
        ''' </summary>
        Function FileContent(ByVal Path As String, ByVal FileName As String) As FileInformation
            If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                Dim sTargetFile = ""

                If Path <> "" And FileName <> "" Then
                    sTargetFile = Path + "\" + FileName
                ElseIf Path <> "" Then
                    sTargetFile = Path
                ElseIf FileName <> "" Then
                    sTargetFile = FileName
                End If

                Dim DirectoryInfo As New DirectoryInfo(GeneratePath(Path))
                Dim Files As FileInfo() = DirectoryInfo.GetFiles(FileName)
                Dim FileList As New FileInformation

                ' A missing file gives Nothing, not an exception. Callers such as SOLRIFENOpenFile and
                ' DownloadFileLocal depend on checking for that.
                If Files Is Nothing OrElse Files.Length <= 0 Then
                    Return Nothing
                Else
                    Dim File As FileInfo = Files(0)

                    With FileList
                        .Name = File.Name
                        .Size = File.Length
                        .LastAccess = File.LastAccessTime
                        .CreatedDate = File.CreationTime
                        .LastModified = File.LastWriteTime
                        .FileType = File.Extension
                        .FileLocation = File.DirectoryName
                        .FileContent = ReadFile(GeneratePath(sTargetFile))
                        .Extension = File.Extension

                        If Path <> "" Then
                            .RelativePath = Path
                        Else
                            ' With an empty Path, the folder part of FileName becomes the relative
                            ' path. Example: "Cases\a.pdf" gives "Cases", and "a.pdf" gives "".
                            Dim sRelPath As String = IO.Path.Combine(Path, FileName)
                            Dim sPath = Mid(sRelPath, 1, Math.Max(InStrRev(sRelPath, "\") - 1, 0))

                            .RelativePath = sPath
                        End If
                    End With

                    Return FileList
                End If
            Else
                Return Variables.SOLRIFEN.FileContent(Path, FileName)
            End If
        End Function
#End Region

        ''' <summary>
        ''' Places local paths on the clipboard as a file-drop list, so a paste in the shell copies
        ''' or moves them.
        ''' </summary>
        Public Sub CopyFilesToClipboard(ByVal files As String(), Optional ByVal cut As Boolean = False, Optional ByVal CaseId As Long? = Nothing)

            If files Is Nothing Then Return

            ' In SOLRIFEN mode nothing is placed on the clipboard, because the entries are service
            ' paths that Explorer cannot resolve.
            If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                Dim data As IDataObject = New DataObject(DataFormats.FileDrop, files)

                ' prepare for move...

                Dim dropEffect As New MemoryStream(4) ' 4 = enough for uint32

                ' IIf evaluates both branches. That is harmless here because both are constants.
                Dim bytes As Byte() = New Byte() {CByte(IIf(cut, 2, 5)), 0, 0, 0} ' 2 = move; 5 = copy -- just the first byte is significant

                dropEffect.Write(bytes, 0, bytes.Length)

                ' The shell reads this "Preferred DropEffect" stream to decide between move and
                ' copy when the user pastes.
                data.SetData("Preferred DropEffect", dropEffect)

                ' Clipboard.SetDataObject without the copy flag keeps the data only while this
                ' process runs, and it must be called from an STA thread.
                Clipboard.SetDataObject(data)

            End If
        End Sub

        ''' <summary>
        ''' Returns the path of the file that was, or would be, opened. GetFileStream relies on that
        ''' when it passes OpenProcess:=False. An empty FileName returns an empty string before any
        ''' model check. With AbsolutePath set, FileName is the full path and Path is ignored.
        ''' Errors are reported through Message and yield an empty string.
        ''' </summary>
        Public Function Open_Document(ByVal Path As String, ByVal FileName As String, Optional ByVal OpenProcess As Boolean = True,
                                      Optional ByVal AbsolutePath As Boolean = False, Optional ByVal [ReadOnly] As Boolean = False,
                                      Optional ByVal DocumentPersonId As Long? = Nothing) As String

            Try

                If FileName = "" Then
                    Return String.Empty
                Else
                    If Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.SOLRIFEN Then
                        ' In SOLRIFEN mode the file is fetched into a local temp copy, and that
                        ' copy's path is returned.
                        Return SOLRIFENOpenFile(Path, FileName, OpenProcess)
                    Else
                        Dim sFullPath = ""

                        If AbsolutePath Then
                            sFullPath = FileName
                        Else
                            sFullPath = GeneratePath(Path) + "\" + FileName
                        End If

                        Dim fFile As New FileInfo(sFullPath)

                        If OpenProcess Then
                            ' The extension is compared in upper case, so ".dotx" and ".DOTX" take
                            ' the same branch.
                            Select Case UCase(fFile.Extension)
                                Case ".DOT", ".DOTX"

                                    ' Late-bound COM automation through CreateObject. The member
                                    ' calls below resolve at run time, which needs Option Strict
                                    ' Off.
                                    Dim App As Object = CreateObject("Word.Application")

                                    If [ReadOnly] Then
                                        App.Documents.Open(FileName:=sFullPath, [ReadOnly]:=True)

                                    Else
                                        App.Documents.Open(FileName:=sFullPath)
                                    End If

                                    ' Form-field shading is set after the document is open and
                                    ' before the window is shown. Releasing App does not quit the
                                    ' application, so it stays open for the user.
                                    App.ActiveDocument.FormFields.Shaded = True
                                    App.Visible = True
                                    App = Nothing

                                Case Else
                                    ' Other extensions open through the shell's file association
                                    ' for that extension.
                                    System.Diagnostics.Process.Start(sFullPath)
                            End Select
                        End If

                        Return sFullPath
                    End If

                End If
            Catch ex As Exception
                Message(ex, True)
                Return String.Empty
            End Try

        End Function
        ''' <summary>
        ''' The local branch takes the target name from FI.Name but copies from the path in
        ''' FileName. The target is rooted with MakePathString and made unique with
        ''' CheckFileExistance, so an existing file is never replaced.
        ''' </summary>
        Private Function SaveFileToDirectory(ByVal FI As FileInfo, ByVal Path As String, ByVal FileName As String) As Boolean
            Try

                If (Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.FILESYSTEM) Then
                    Dim sTargetPath As String = ""

                    sTargetPath = MakePathString(Path, FI.Name)
                    sTargetPath = CheckFileExistance(sTargetPath, FI.Name)

                    If sTargetPath = "" Then
                        Return False
                    Else
                        File.Copy(FileName, sTargetPath, True)
                    End If
                Else
                    ' In SOLRIFEN mode the local file at FI.FullName is uploaded under its own name
                    ' with no uniqueness check.
                    Variables.SOLRIFEN.FileUpload(Path, FI.Name, ReadFile(FI.FullName))
                End If

                Return True
            Catch ex As Exception
                Message(ex, True)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Stores bytes under Path\FileName. Without Overwrite, a taken name is replaced by a
        ''' numbered variant, such as "a1.pdf". Errors from either backend are caught here and
        ''' reported through Message instead of propagating.
        ''' </summary>
        Public Function SaveFileToDirectory(ByVal bytes() As Byte, ByVal Path As String, ByVal FileName As String,
                                            Optional ByVal Overwrite As Boolean = False) As String
            Try
                Dim sTargetPath = ""

                If Variables.Config.DatabaseServer.FileSystemModel = Variables.FileSystemModelType.SOLRIFEN Then
                    ' In SOLRIFEN mode the returned value is a combined folder\name. It is passed as
                    ' the file name with an empty folder. Overwrite keeps the given name.
                    sTargetPath = If(Overwrite, IO.Path.Combine(Path, FileName), SOLRIFENCheckFileExistance(Path, FileName))

                    If sTargetPath = "" Then
                        Return False
                    Else
                        FileUpload("", sTargetPath, bytes)
                    End If
                Else
                    ' MakePathString roots under FilePath whatever GeneratePath would do. An empty
                    ' FilePath gives a path starting with "\".
                    sTargetPath = MakePathString(Path, FileName)

                    If Not Overwrite Then sTargetPath = CheckFileExistance(sTargetPath, FileName)

                    If sTargetPath = "" Then
                        Return False
                    Else

                        ' SaveFileStream either returns True or throws, and a throw is reported by
                        ' the handler below.
                        If Not SaveFileStream(sTargetPath, bytes) Then Return False
                    End If
                End If

                Return True
            Catch ex As Exception
                Message(ex, True)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' FileMode.Create truncates an existing file or creates a new one, and the folder must
        ''' already exist. Every failure is rethrown wrapped, so the method does not return False.
        ''' </summary>
        Public Function SaveFileStream(ByVal Filename As String, ByVal Content() As Byte) As Boolean
            Dim Fs As FileStream = Nothing

            Try
                Fs = File.Open(Filename, FileMode.Create, FileAccess.Write)

                Dim Count As Integer = Content.Length

                Fs.Write(Content, 0, Count)
                Fs.Flush()
                Fs.Close()
                Fs.Dispose()

                Return True
            Catch ex As UnauthorizedAccessException
                Throw New Exception("", ex)
            Catch ex As Exception
                Throw New Exception("", ex)
            Finally
                If Fs IsNot Nothing Then
                    Fs.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Finds a free name in TargetPath by appending 1, 2, 3 and so on before the last dot.
        ''' Example: with "report.pdf" taken, it tries "report1.pdf", then "report2.pdf", and so on,
        ''' returning Path.Combine(TargetPath, name) for the first one FileExists reports as absent.
        ''' FileExists dispatches on the model, so in SOLRIFEN mode each probe is a service call.
        ''' </summary>
        Public Function SOLRIFENCheckFileExistance(ByVal TargetPath As String, ByVal FileName As String) As String
            If Not FileExists(TargetPath, FileName) Then
                Return Path.Combine(TargetPath, FileName)
            Else
                Dim sExt As String = ""

                ' The last dot splits name and extension, so "a.b.pdf" gives base "a.b" and
                ' extension "pdf".
                Dim iPos As Integer = InStrRev(FileName, ".")

                If iPos > 0 Then sExt = Mid(FileName, iPos + 1)

                Dim sTempFileName As String
                Dim i As Integer

                i = 0
                sTempFileName = ""

                Dim sTempFilename2 = FileName

                If iPos > 0 Then
                    sTempFilename2 = Mid(FileName, 1, iPos - 1)
                End If

                Do
                    i = i + 1
                    sTempFileName = sTempFilename2 & Trim(i.ToString()) & "." & sExt
                Loop While FileExists(TargetPath, sTempFileName)

                Return Path.Combine(TargetPath, sTempFileName)
            End If
        End Function

        ''' <summary>
        ''' Reads the whole local SourceFile into memory and uploads it under a free name. The
        ''' combined folder\name is passed as the file name with an empty folder, as in
        ''' SaveFileToDirectory.
        ''' </summary>
        Public Function SOLRIFENUploadFile(ByVal SourceFile As String, ByVal DestinationPath As String, ByVal DestinationFile As String) As Boolean
            Dim sDestPath As String = SOLRIFENCheckFileExistance(DestinationPath, DestinationFile)

            If sDestPath = "" Then Return False

            Return FileUpload("", sDestPath, File.ReadAllBytes(SourceFile))
        End Function

        ''' <summary>
        ''' The local counterpart of SOLRIFENCheckFileExistance, working on a full path. Example: if
        ''' "D:\Store\Cases\a.pdf" exists, it tries "D:\Store\Cases\a1.pdf", then "a2.pdf", and so
        ''' on, and returns the first path File.Exists reports as absent. A free FullName is
        ''' returned unchanged.
        ''' </summary>
        Public Function CheckFileExistance(ByVal FullName As String, ByVal FileName As String) As String
            Dim sExt As String = ""
            Dim iPos As Integer

            If Not File.Exists(FullName) Then
                Return FullName
            Else
                iPos = InStrRev(FullName, ".")

                If iPos > 0 Then sExt = Mid(FullName, iPos + 1)

                Dim sTempFileName As String
                Dim i As Integer

                i = 0
                sTempFileName = ""

                Dim sTempFilename2 = FullName

                If iPos > 0 Then
                    sTempFilename2 = Mid(FullName, 1, iPos - 1)
                End If

                Do
                    i = i + 1
                    sTempFileName = sTempFilename2 & Trim(i.ToString()) & "." & sExt
                Loop While File.Exists(sTempFileName)

                Return sTempFileName
            End If
        End Function

        ''' <summary>
        ''' Fits an image inside a width by height box while keeping its aspect ratio, and never
        ''' enlarges it. Example: 800x600 into 400x400 gives ratios 2 and 1.5. Width wins, so the
        ''' result is 400 by 600/2 = 300.
        ''' </summary>
        Private Function SizeOfImage(ByVal img As Image, ByVal width As Integer, ByVal height As Integer) As Size
            If img.Width <= width AndAlso img.Height <= height Then
                Return New Size(img.Width, img.Height)
            Else
                Dim NewWidth As Integer
                Dim NewHeight As Integer

                If img.Width / width > img.Height / height Then
                    NewWidth = width
                    ' The Double result is converted to Integer on assignment, which rounds to the
                    ' nearest integer, with halves going to the even neighbour.
                    NewHeight = img.Height / (img.Width / width)
                Else
                    NewWidth = img.Width / (img.Height / height)
                    NewHeight = height
                End If

                Return New Size(NewWidth, NewHeight)
            End If

        End Function

        ''' <summary>
        ''' An empty id returns an empty string without touching the file. Otherwise the file is
        ''' opened editable with an empty Path, so a relative name resolves directly under the
        ''' GeneratePath root.
        ''' </summary>
        Public Function AttachNewDocumentProcess(ByVal DocumentPersonId As Int32?, ByVal sFileName As String, Optional ByVal OpenProcess As Boolean = True,
                                                 Optional ByVal AbsolutePath As Boolean = False) As String

            Try

                If Not DocumentPersonId.HasValue Then Return String.Empty

                Return Open_Document("", sFileName, OpenProcess, AbsolutePath, [ReadOnly]:=False, DocumentPersonId:=DocumentPersonId)

            Catch ex As Exception
                Message(ex, True)
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Reads the stream from its current Position to a byte array and saves it under LocalPath.
        ''' Callers must rewind the stream first, or the bytes before Position are lost. Without
        ''' FileName, a new GUID becomes the file name. Errors go to Message.
        ''' </summary>
        Public Function SaveFile(ByVal FileStream As MemoryStream, Optional ByVal LocalPath As String = "",
                                 Optional ByVal FileName As String = "", Optional Overwrite As Boolean = False) As Long?

            Try

                If FileStream Is Nothing Then Return Nothing

                Dim sPath As String = ""

                Dim sExt As String = ""

                sPath = LocalPath

                ' Without a file name there is no extension, so the name gets no dot.
                Dim sTempFileName As String = Guid.NewGuid.ToString() + If(sExt = "", "", "." + sExt)

                If FileName <> "" Then
                    sTempFileName = FileName

                    If InStr(sTempFileName, ".") > 0 Then
                        sExt = Mid(sTempFileName, InStr(sTempFileName, ".") + 1, 3)
                    End If
                End If

                ' The parameter named FileStream hides the System.IO type inside this method, so
                ' FileStream here is always the MemoryStream argument.
                Dim FileBitArray(FileStream.Length - 1) As Byte

                FileStream.Read(FileBitArray, 0, FileStream.Length)

                Dim SavedFileName As String = SaveFileToDirectory(FileBitArray, sPath, sTempFileName, Overwrite)
                If SavedFileName = "" Then Return Nothing

                If Overwrite Then
                    Return Nothing
                End If

            Catch ex As Exception
                Message(ex, True)
            End Try
        End Function


#Region "SOLRIFEN"
        ''' <summary>
        ''' Copies the file's content into the user's temp folder under a numbered name and can open
        ''' it there. If FileContent returns Nothing, reading its Name throws, and the handler
        ''' reports the error and returns an empty string. The temp copy is not removed here.
        ''' </summary>
        Function SOLRIFENOpenFile(ByVal FilePath As String, ByVal FileName As String, Optional ByVal OpenProcess As Boolean = True) As String
            Try
                Dim FullName As String = Path.Combine(FilePath, FileName)
                Dim FileContent As FileInformation = mdlFileSystem.FileContent(FilePath, FileName)

                Dim sTempFolder As String = Path.GetTempPath()
                Dim sTempFileName As String = ""
                Dim nCounter As Integer = 0

                Do
                    nCounter += 1

                    'prepare temp file name
                    sTempFileName = Strings.Mid(FileContent.Name, 1, (Len(FileContent.Name) - Len(FileContent.Extension))) & Trim(nCounter.ToString()) & FileContent.Extension

                Loop While File.Exists(Path.Combine(sTempFolder, sTempFileName))

                Dim sTempFilePath As String = Path.Combine(sTempFolder, sTempFileName)

                File.WriteAllBytes(sTempFilePath, FileContent.FileContent)

                If OpenProcess Then
                    Process.Start(sTempFilePath)
                End If

                Return sTempFilePath
            Catch ex As Exception
                Message(ex, True)
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Gets a local path through Open_Document without launching anything. In SOLRIFEN mode
        ''' that path is a temp copy, and locally it is the stored file itself. The file is then
        ''' copied into memory.
        ''' </summary>
        Public Function GetFileStream(ByVal FilePath As String, ByVal FileName As String) As MemoryStream
            ' Opens the file located at the specified path
            Dim LocalFilePath As String = Open_Document(FilePath, FileName, OpenProcess:=False)

            If LocalFilePath = "" Then
                Return Nothing
            Else
                Dim Fs As FileStream = File.OpenRead(LocalFilePath)

                Dim MS As New MemoryStream

                ' After CopyTo the MemoryStream's Position is at its end, so a caller must reset
                ' Position to 0 before reading the returned stream.
                Fs.CopyTo(MS)

                Fs.Close()

                Return MS
            End If
        End Function

        ''' <summary>
        ''' Writes the file into Variables.Config.UserDataPath under its own name, or under
        ''' NewFileName when one is given, and returns that local path. RelativePath is passed back
        ''' by reference from FileContent. A missing source gives an empty string.
        ''' </summary>
        Public Function DownloadFileLocal(ByVal FilePath As String, ByVal FileName As String, Optional ByRef RelativePath As String = "", Optional ByVal NewFileName As String = "") As String
            ' Opens the file located at the specified path
            Dim fileInfo As FileInformation = mdlFileSystem.FileContent(FilePath, FileName)

            If fileInfo Is Nothing Then Return String.Empty

            Dim sLocalFilePath As String = Path.Combine(Variables.Config.UserDataPath, fileInfo.Name)

            If NewFileName <> "" Then
                sLocalFilePath = Path.Combine(Variables.Config.UserDataPath, NewFileName)
            End If

            RelativePath = fileInfo.RelativePath

            ' An existing local file is deleted first, so the new copy fully replaces it. Write
            ' failures from SaveFileStream are not caught here and reach the caller wrapped.
            If File.Exists(sLocalFilePath) Then
                File.Delete(sLocalFilePath)
            End If

            SaveFileStream(sLocalFilePath, fileInfo.FileContent)

            Return sLocalFilePath
        End Function

#End Region

    End Module


End Namespace
