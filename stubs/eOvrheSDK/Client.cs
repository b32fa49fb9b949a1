// Stand-in for the eOvrhe signing SDK (a signing device and its service), which can't be had here.
// SignDocuments writes <name><suffix><extension> into the output folder for each input file: the
// document's bytes followed by an RSA signature over them, made with the named digest (SHA-1;
// SHA-2 and SHA-256 as SHA-256) and a key that the stand-in makes for the process.
using System;
using System.IO;
using System.Security.Cryptography;

namespace eOvrheSDK.eOvrheApiv2
{
    public class ResponseData
    {
        /// <summary>True only when every file was signed.</summary>
        public bool success { get; set; }
    }

    public static class Client
    {
        private static readonly RSACryptoServiceProvider Key = new RSACryptoServiceProvider(2048);

        public static ResponseData SignDocuments(string certificate, string[] files, string outputFolder, string user, string password,
            string suffix, string algorithm, bool overwrite)
        {
            var response = new ResponseData { success = files != null && files.Length > 0 };
            string digest;
            switch (algorithm)
            {
                case "SHA-1": digest = "SHA1"; break;
                case "SHA-2":
                case "SHA-256": digest = "SHA256"; break;
                default: return new ResponseData { success = false };
            }
            if (!Directory.Exists(outputFolder)) return new ResponseData { success = false };
            foreach (var file in files ?? new string[0])
            {
                var target = Path.Combine(outputFolder, Path.GetFileNameWithoutExtension(file) + suffix + Path.GetExtension(file));
                if (!File.Exists(file) || (File.Exists(target) && !overwrite))
                {
                    response.success = false;
                    continue;
                }
                var document = File.ReadAllBytes(file);
                byte[] signature;
                lock (Key) signature = Key.SignData(document, digest);
                using (var output = File.Create(target))
                {
                    output.Write(document, 0, document.Length);
                    output.Write(signature, 0, signature.Length);
                }
            }
            return response;
        }
    }
}
