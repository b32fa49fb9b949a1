using System;
using System.Collections.Specialized;

namespace SOLRIFEN.Helpers.NET
{
    /// <summary>Where the server lives: ApiRoot is its base address.</summary>
    public class SOLRIFENApiSettings
    {
        public string ApiRoot { get; set; }
    }

    /// <summary>The logged-in client: the token that every request after the login carries.</summary>
    public class ClientData
    {
        public ClientData(NameValueCollection values)
        {
            Token = values["token"];
        }

        public string Token { get; private set; }
    }

    /// <summary>A file or folder on the server.</summary>
    public class FileResult
    {
        public string Name { get; set; }
        public string FullPath { get; set; }
        public long Size { get; set; }
        public string Extension { get; set; }
        public DateTime CreationTime { get; set; }
        public DateTime LastAccessTime { get; set; }
        public DateTime LastWriteTime { get; set; }
    }

    /// <summary>A finished request: its Methods name, the response and its body. ApiHelper leaves Error
    /// empty: a failed request throws an ApiException instead.</summary>
    public class WebRequestArgs : EventArgs
    {
        public string Method { get; set; }
        public System.Net.WebResponse Response { get; set; }
        public byte[] Content { get; set; }
        public Exception Error { get; set; }
    }

    public class ResponseErrorArgs : EventArgs
    {
    }

    public class ProgressStatusArgs : EventArgs
    {
    }
}
