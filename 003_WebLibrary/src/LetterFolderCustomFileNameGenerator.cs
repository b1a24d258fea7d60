using System;
using System.Web;
using System.Collections;
using System.IO;
using MimeVex.Common.Providers;
using MimeVex.Common;

namespace WebLibrary
{
    public class LetterFolderCustomFileNameGenerator : ICustomFileNameGenerator
    {
        public string GenerateFileName(UploadedFile file)
        {
            // When base settings are present, this branch returns an empty name.
            if (HttpContext.Current.Session["baseHashtable"] != null)
            {
                Hashtable hash = (Hashtable)HttpContext.Current.Session["baseHashtable"];
                string fileName = "";
                
                Guid g = Guid.NewGuid();
                string[] s = file.ClientName.Split(new char[] { '.' });

                return fileName;
            }
            else
            {
                // The folder is written to the session before the name is built, so the name's
                // prefix always matches what the session records.
                HttpContext.Current.Session["test"] = "temp";
                string[] s = file.ClientName.Split(new char[] { '.' });
                string fileName = "";
                Guid g = Guid.NewGuid();
                // Example: a client name of "report.final.pdf" splits into three parts and only
                // "pdf" is kept, giving the folder "temp" plus a new GUID plus ".pdf". A name with
                // no dot keeps the whole name as the extension.
                fileName = HttpContext.Current.Session["test"] + Path.DirectorySeparatorChar.ToString() + g.ToString() +
                    "." + StripInvalidFileNameChars(s[s.Length - 1]);
                return fileName;
            }
        }

        /// <summary>
        /// Removes every character that Path.GetInvalidFileNameChars reports, keeping the rest in
        /// order; an empty input returns an empty string.
        /// </summary>
        private static string StripInvalidFileNameChars(string value)
        {
            char[] invalid = Path.GetInvalidFileNameChars();
            System.Text.StringBuilder sb = new System.Text.StringBuilder(value.Length);
            foreach (char c in value)
            {
                if (Array.IndexOf(invalid, c) < 0)
                {
                    sb.Append(c);
                }
            }
            return sb.ToString();
        }
    }
}
