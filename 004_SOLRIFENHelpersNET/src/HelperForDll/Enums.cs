namespace SOLRIFEN.Helpers.NET.HelperForDll
{
    /// <summary>
    /// Values start at one, so a default zero matches no named kind.
    /// </summary>
    public enum ObjectTypes
    {
        Container = 1,
        File = 2
    }

    /// <summary>
    /// Values are explicit and start at one; a zero value names no right level.
    /// </summary>
    public enum AccessRights
    {
        Full = 1,
        /// <summary>
        /// The client can read a file or list the folder content.
        /// </summary>
        Read = 2,
        /// <summary>
        /// The client can modify a file or folder with the one exception that he cannot rename a folder, since this would result in a the folder having a different ID, basically this means we need to create a new folder if we want to change the renamed a folder.
        /// </summary>
        Write = 3,
        /// <summary>
        /// Same as Write but with the ability also to modify access rights
        /// </summary>
        Modify = 4,
        /// <summary>
        /// Denies the client all access rights this is must qual to "Deny all"
        /// </summary>
        Denied = 5
    }

    /// <summary>
    /// All is zero, so an unset value reads as All.
    /// </summary>
    public enum OwnerTypes
    {
        All = 0,
        Company = 1,
        Application = 2,
        User = 3,
        Service = 4,
        Superadmin = 5
    }

    /// <summary>
    /// Explicit values keep scopes stable if members are reordered.
    /// </summary>
    public enum SettingsItemType
    {
        SystemSettings = 1,
        ApplicationSettings = 2,
        OwnerSettings = 3
    }
}
