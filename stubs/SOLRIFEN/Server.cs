// Stand-in for the SOLRIFEN document-store server: a small HTTP server on 127.0.0.1 that keeps
// the files in one folder and answers the requests that SOLRIFEN.Helpers.NET.ApiHelper makes.
//
// Start: mono SOLRIFENServer.exe --port 8085 --root <folder> --app <application id> --user <name>:<password> [--user ...]
// Every request is POST /<method>?<arguments>, with the AppID header (and the Token header after a login):
//   RequestToken ?user&password&ownerType -> the token as JSON; 401 for an unknown user or application
//   Ping -> text; needs no token. Every other method needs a valid token (401 without one).
//   FolderExists, FileExists ?path -> true/false        DownloadFile ?path -> the bytes; 404 when missing
//   UploadFile ?path, body = the file -> true             DeleteFile ?path -> true; 404 when missing
//   CopyFile ?path&target&overwrite, MoveFile ?path&target&overwrite&createFolders -> the new file; 409 when the target exists
//   CreateFolder ?path -> true     DeleteFolder ?path&onlyIfEmpty&recursive -> true; 409 when refused
//   GetFolderList ?path, GetFileList ?path&extension -> [file]     FileInfo ?path -> file or null
// A file is {Name, FullPath, Size, Extension, CreationTime, LastAccessTime, LastWriteTime}.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json;

namespace SOLRIFENServer
{
    public class Server
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly string root;
        private readonly string appId;
        private readonly Dictionary<string, string> users;
        private readonly HashSet<string> tokens = new HashSet<string>();

        public Server(int port, string root, string appId, Dictionary<string, string> users)
        {
            this.root = Path.GetFullPath(root);
            this.appId = appId;
            this.users = users;
            Directory.CreateDirectory(this.root);
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public static void Main(string[] args)
        {
            int port = 8085;
            string root = "solrifen-files", app = "";
            var users = new Dictionary<string, string>();
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i])
                {
                    case "--port": port = int.Parse(args[i + 1]); break;
                    case "--root": root = args[i + 1]; break;
                    case "--app": app = args[i + 1]; break;
                    case "--user":
                        var parts = args[i + 1].Split(new[] { ':' }, 2);
                        users[parts[0]] = parts.Length > 1 ? parts[1] : "";
                        break;
                }
            }
            var server = new Server(port, root, app, users);
            server.Start();
            Console.WriteLine("SOLRIFEN stand-in on http://127.0.0.1:" + port + "/, files in " + server.root);
            System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
        }

        public void Start()
        {
            listener.Start();
            new System.Threading.Thread(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = listener.GetContext(); } catch (Exception) { return; }
                    try { Answer(context); }
                    catch (Exception ex) { Reply(context, 500, ex.Message); }
                }
            }) { IsBackground = true }.Start();
        }

        public void Stop() => listener.Close();

        private void Answer(HttpListenerContext context)
        {
            var request = context.Request;
            var method = request.Url.AbsolutePath.Trim('/');
            string Arg(string name) => request.QueryString[name] ?? "";
            bool Flag(string name) => bool.TryParse(Arg(name), out var b) && b;

            if (method == "Ping") { Reply(context, 200, "SOLRIFEN " + DateTime.Now.ToString("s")); return; }
            if (request.Headers["AppID"] != appId) { Reply(context, 401, "unknown application"); return; }
            if (method == "RequestToken")
            {
                if (!users.TryGetValue(Arg("user"), out var password) || password != Arg("password"))
                { Reply(context, 401, "unknown user or wrong password"); return; }
                var token = Guid.NewGuid().ToString();
                lock (tokens) tokens.Add(token);
                Json(context, token);
                return;
            }
            lock (tokens)
                if (!tokens.Contains(request.Headers["Token"] ?? "")) { Reply(context, 401, "no valid token"); return; }

            var path = Local(Arg("path"));
            switch (method)
            {
                case "FolderExists": Json(context, Directory.Exists(path)); break;
                case "FileExists": Json(context, File.Exists(path)); break;
                case "DownloadFile":
                    if (!File.Exists(path)) { Reply(context, 404, "no such file"); break; }
                    Reply(context, 200, File.ReadAllBytes(path));
                    break;
                case "UploadFile":
                    Directory.CreateDirectory(Path.GetDirectoryName(path));
                    using (var file = File.Create(path)) request.InputStream.CopyTo(file);
                    Json(context, true);
                    break;
                case "CopyFile":
                case "MoveFile":
                    var target = Local(Arg("target"));
                    if (!File.Exists(path)) { Reply(context, 404, "no such file"); break; }
                    if (File.Exists(target) && !Flag("overwrite")) { Reply(context, 409, "the target exists"); break; }
                    var folder = Path.GetDirectoryName(target);
                    if (!Directory.Exists(folder))
                    {
                        if (method == "MoveFile" && !Flag("createFolders")) { Reply(context, 404, "no such folder"); break; }
                        Directory.CreateDirectory(folder);
                    }
                    if (method == "CopyFile") File.Copy(path, target, true);
                    else { if (File.Exists(target)) File.Delete(target); File.Move(path, target); }
                    Json(context, Describe(new FileInfo(target)));
                    break;
                case "DeleteFile":
                    if (!File.Exists(path)) { Reply(context, 404, "no such file"); break; }
                    File.Delete(path);
                    Json(context, true);
                    break;
                case "CreateFolder":
                    Directory.CreateDirectory(path);
                    Json(context, true);
                    break;
                case "DeleteFolder":
                    if (!Directory.Exists(path) || path == root) { Reply(context, 404, "no such folder"); break; }
                    var entries = Directory.GetFileSystemEntries(path);
                    if ((Flag("onlyIfEmpty") && entries.Length > 0) || (!Flag("recursive") && Directory.GetDirectories(path).Length > 0))
                    { Reply(context, 409, "the folder is not empty"); break; }
                    Directory.Delete(path, true);
                    Json(context, true);
                    break;
                case "GetFolderList":
                    if (!Directory.Exists(path)) { Reply(context, 404, "no such folder"); break; }
                    Json(context, new DirectoryInfo(path).GetDirectories().Select(d => new
                    { d.Name, FullPath = Remote(d.Parent.FullName), d.CreationTime, d.LastAccessTime, d.LastWriteTime }));
                    break;
                case "GetFileList":
                    if (!Directory.Exists(path)) { Reply(context, 404, "no such folder"); break; }
                    var extension = Arg("extension").TrimStart('*', '.');
                    Json(context, new DirectoryInfo(path).GetFiles()
                        .Where(f => extension == "" || f.Extension.TrimStart('.').Equals(extension, StringComparison.OrdinalIgnoreCase))
                        .Select(Describe));
                    break;
                case "FileInfo": Json(context, File.Exists(path) ? Describe(new FileInfo(path)) : null); break;
                default: Reply(context, 404, "unknown method " + method); break;
            }
        }

        /// <summary>The client's path (either slash) as a path under the root; it may not leave the root.</summary>
        private string Local(string remote)
        {
            var relative = remote.Replace('\\', '/').Trim('/');
            var full = Path.GetFullPath(Path.Combine(root, relative));
            if (!full.StartsWith(root)) throw new UnauthorizedAccessException("outside the store");
            return full;
        }

        private string Remote(string local) => local.Substring(root.Length).Replace('\\', '/').TrimStart('/');

        private object Describe(FileInfo f) => new
        {
            f.Name, FullPath = Remote(f.DirectoryName), Size = f.Length, f.Extension,
            f.CreationTime, f.LastAccessTime, f.LastWriteTime
        };

        private static void Json(HttpListenerContext context, object value) => Reply(context, 200, JsonConvert.SerializeObject(value));

        private static void Reply(HttpListenerContext context, int status, string text) => Reply(context, status, Encoding.UTF8.GetBytes(text));

        private static void Reply(HttpListenerContext context, int status, byte[] body)
        {
            context.Response.StatusCode = status;
            context.Response.ContentLength64 = body.Length;
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }
    }
}
