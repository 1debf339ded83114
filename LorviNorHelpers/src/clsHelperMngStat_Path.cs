using System;
using System.IO;

namespace LorviNor.Helpers
{
    public class clsHelperMngStat_Path
    {
        /// <summary>The folder the program (or the web site) runs from.</summary>
        public static string HostPath
        {
            get { return AppDomain.CurrentDomain.BaseDirectory; }
        }

        /// <summary>Replaces [WebSiteRoot] by the host folder and %VARIABLES% by their values.</summary>
        public static string ParsePathVaribles(string prmPath)
        {
            if (string.IsNullOrEmpty(prmPath))
            {
                return prmPath;
            }
            string lPath = prmPath.Replace("[WebSiteRoot]", HostPath);
            return Environment.ExpandEnvironmentVariables(lPath);
        }

        public static string GetFullPath(string prmPath)
        {
            return Path.GetFullPath(ParsePathVaribles(prmPath));
        }

        /// <summary>Makes sure the folder of a file path exists.</summary>
        public static void ResloveFilePath(string prmFilePath)
        {
            string lFolder = Path.GetDirectoryName(GetFullPath(prmFilePath));
            if (!string.IsNullOrEmpty(lFolder) && !Directory.Exists(lFolder))
            {
                Directory.CreateDirectory(lFolder);
            }
        }
    }
}
