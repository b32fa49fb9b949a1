using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using SOLRIFEN.Helpers.NET.HelperForDll;

namespace SOLRIFEN.Helpers.NET
{
    /// <summary>
    /// Client of a SOLRIFEN server. Every call is one POST to ApiRoot/&lt;Methods name&gt; with its
    /// arguments in the query, the application id in the AppID header and, once logged in, the
    /// token in the Token header; an upload sends the file as the body. A refused or failed request
    /// throws ApiException.
    /// </summary>
    public class ApiHelper
    {
        private static readonly Methods[] Notified =
            { Methods.RequestToken, Methods.UploadFile, Methods.CopyFile, Methods.MoveFile, Methods.DeleteFile, Methods.DeleteFolder };

        private readonly SOLRIFENApiSettings settings;

        public ApiHelper(SOLRIFENApiSettings settings)
        {
            this.settings = settings;
        }

        public string AppID { get; set; }

        /// <summary>Raised after a login, upload, copy, move, rename or delete has been answered.</summary>
        public event RequestAsyncHandler OnUploadEnded;

        /// <summary>The token of a known user of this application, or null when the server refuses.</summary>
        public Guid? Login(string user, string password, OwnerTypes ownerType)
        {
            try
            {
                var body = Send(Methods.RequestToken, null, null, "user", user, "password", password, "ownerType", ((int)ownerType).ToString());
                return JsonConvert.DeserializeObject<Guid?>(Encoding.UTF8.GetString(body));
            }
            catch (ApiException ex) when (ex.ErrorCode == ApiExceptionCode.Unauthorized)
            {
                return null;
            }
        }

        public string Ping() => Encoding.UTF8.GetString(Send(Methods.Ping, null, null));

        public bool FolderExists(ClientData data, string path) => Call<bool>(Methods.FolderExists, data, "path", path);

        public bool FileExists(ClientData data, string path) => Call<bool>(Methods.FileExists, data, "path", path);

        public byte[] DownloadFile(ClientData data, string path) => Send(Methods.DownloadFile, data, null, "path", path);

        public bool UploadFile(ClientData data, string path, byte[] content) =>
            Parse<bool>(Send(Methods.UploadFile, data, content, "path", path));

        public bool RenameFile(ClientData data, string path, string target) => MoveFile(data, path, target, false, false);

        public bool CopyFile(ClientData data, string path, string target, bool overwrite) =>
            Call<FileResult>(Methods.CopyFile, data, "path", path, "target", target, "overwrite", overwrite.ToString()) != null;

        public bool MoveFile(ClientData data, string path, string target, bool overwrite, bool createFolders) =>
            Call<FileResult>(Methods.MoveFile, data, "path", path, "target", target, "overwrite", overwrite.ToString(),
                "createFolders", createFolders.ToString()) != null;

        public bool DeleteFile(ClientData data, string path) => Call<bool>(Methods.DeleteFile, data, "path", path);

        public bool CreateFolder(ClientData data, string path) => Call<bool>(Methods.CreateFolder, data, "path", path);

        /// <summary>onlyIfEmpty refuses a folder that holds anything; recursive lets its subfolders go with it.</summary>
        public bool DeleteFolder(ClientData data, string path, bool onlyIfEmpty, bool recursive) =>
            Call<bool>(Methods.DeleteFolder, data, "path", path, "onlyIfEmpty", onlyIfEmpty.ToString(), "recursive", recursive.ToString());

        public List<FileResult> GetFolderList(ClientData data, string path) => Call<List<FileResult>>(Methods.GetFolderList, data, "path", path);

        /// <summary>The files of a folder, only those with the extension when one is given.</summary>
        public List<FileResult> GetFilesList(ClientData data, string path, string extension) =>
            Call<List<FileResult>>(Methods.GetFileList, data, "path", path, "extension", extension);

        /// <summary>null when there is no such file.</summary>
        public FileResult GetFileInfo(ClientData data, string path) => Call<FileResult>(Methods.FileInfo, data, "path", path);

        private T Call<T>(Methods method, ClientData data, params string[] query) => Parse<T>(Send(method, data, null, query));

        private static T Parse<T>(byte[] body) => JsonConvert.DeserializeObject<T>(Encoding.UTF8.GetString(body));

        /// <summary>query holds name and value in turn.</summary>
        private byte[] Send(Methods method, ClientData data, byte[] body, params string[] query)
        {
            var url = new StringBuilder(settings.ApiRoot.TrimEnd('/')).Append('/').Append(method);
            for (int i = 0; i < query.Length; i += 2)
                url.Append(i == 0 ? '?' : '&').Append(query[i]).Append('=').Append(Uri.EscapeDataString(query[i + 1] ?? ""));
            try
            {
                var request = (HttpWebRequest)WebRequest.Create(url.ToString());
                request.Method = "POST";
                request.Headers["AppID"] = AppID ?? "";
                if (data?.Token != null) request.Headers["Token"] = data.Token;
                body = body ?? new byte[0];
                request.ContentLength = body.Length;
                using (var stream = request.GetRequestStream()) stream.Write(body, 0, body.Length);
                using (var response = (HttpWebResponse)request.GetResponse())
                using (var content = new MemoryStream())
                {
                    response.GetResponseStream().CopyTo(content);
                    var bytes = content.ToArray();
                    if (Notified.Contains(method))
                        OnUploadEnded?.Invoke(this, new WebRequestArgs { Method = method.ToString(), Response = response, Content = bytes });
                    return bytes;
                }
            }
            catch (WebException ex)
            {
                var status = (ex.Response as HttpWebResponse)?.StatusCode;
                throw new ApiException(status == HttpStatusCode.Unauthorized ? ApiExceptionCode.Unauthorized : ApiExceptionCode.General, ex);
            }
        }
    }
}
