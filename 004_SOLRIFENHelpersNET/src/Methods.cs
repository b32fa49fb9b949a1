/*
 * Names the remote operations as a single enum and declares three event-handler signatures, each
 * taking the raising object and an argument object of its own type.
 */
namespace SOLRIFEN.Helpers.NET
{
    /// <summary>
    /// Members carry no explicit values, so they are numbered from zero in declaration order
    /// (UploadFileAsync is 0, UploadFile 1, CopyFile 37); inserting or reordering members shifts
    /// the numbers of every later member.
    /// </summary>
    public enum Methods
    {
        UploadFileAsync,
        UploadFile,
        DownloadFile,
        GetFolderList,
        GetFileList,
        DeleteFolder,
        DeleteFile,
        MoveFile,
        CreateFolder,
        RegisterOwner,
        RequestToken,
        MoveFolder,
        Ping,
        FileExists,
        FolderExists,
        FileInfo,
        FolderInfo,
        AddFolderRights,
        AddFileRights,
        PingDb,
        ChangePassword,
        GetOwnerList,
        GetFolderOwnerList,
        GetFileOwnerList,
        GetOwnerByUID,
        KeepAlive,
        SaveOwner,
        ChangeOwnerStatus,
        GetOwnerSettings,
        GetOwnerSetting,
        SaveOwnerSetting,
        DeleteOwnerSettings,
        SetFileInfo,
        GetUser,
        GetUserUID,
        AddOwnerRights,
        RemoveOwnerRights,
        CopyFile
    }

    public delegate void ResponseErrorHandler(object sender, ResponseErrorArgs e);
    public delegate void ProgressStatusHandler(object sender, ProgressStatusArgs e);
    public delegate void RequestAsyncHandler(object sender, WebRequestArgs e);
}
