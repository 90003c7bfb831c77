/*
 * Builds file system locations for the application from two roots: the directory of the executing
 * assembly and a per-user application data folder. Assembly-relative paths give the library
 * database and the Browser executable. Config, log and cache paths sit under the application data
 * folder, nested in a company folder and then a product folder. Config file names follow one
 * pattern, "edn" + suffix + ".config".
 */
using System;
using System.IO;
using System.Reflection;
using GARRALIN.DataInsight.Database.Allatia.Contracts;



namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class PathRetriever
    {
        private const Environment.SpecialFolder ApplicationDataFolder = Environment.SpecialFolder.ApplicationData;
        public const string BrowserName = "Browser";
        private const string CompanyName = @"Contoso Analytics";
        private const string ProductName = @"EViews Data Navigation";
        private const string CacheFolderName = @"Cache";
        
        //assembly path
        public static string GetAsmDir()
        {
            // CodeBase is a URI, so it is turned back into a local file path before its directory
            // is taken.
            Uri uri = new Uri(Assembly.GetExecutingAssembly().CodeBase);
            return Path.GetDirectoryName(uri.LocalPath);
        }

        public static string GetLibDir()
        {
          
           // Returns a file path rather than a directory: the SQLite file in the Library subfolder
           // next to the assembly.
           return Path.Combine(GetAsmDir(), @"Library\library.sqlite");
        }

        public static string GetExePath()
        {
            // Yields <assembly dir>\Browser\Browser.exe.
            return Path.Combine(GetExeDir(), string.Format(@"{0}.exe", BrowserName));
        }

        public static string GetExeDir()
        {
            return Path.Combine(GetAsmDir(), BrowserName);
        }


        private static string GetConfigFilePath(Environment.SpecialFolder folderType, string fileSuffix)
        {
            // For suffix ".profile" this gives "edn.profile.config" inside the application data
            // path.
            return Path.Combine(GetApplicationDataPath(folderType), string.Format("{0}{1}.config", "edn", fileSuffix));
        }


        private static string GetApplicationDataPath(Environment.SpecialFolder folderType)
        {
            // Two nested Combine calls produce <special folder>\<company>\<product>.
            return Path.Combine(Path.Combine(Environment.GetFolderPath(folderType), CompanyName), ProductName);
        }

        public static string GetCacheFolderPath()
        {
            return Path.Combine(GetApplicationDataPath(ApplicationDataFolder), CacheFolderName);
        }

        public static string GetLogFilePath()
        {
            return GetConfigFilePath(ApplicationDataFolder, ".log4net");
        }

        public static string GetProfileConfigFilePath()
        {
            return GetConfigFilePath(ApplicationDataFolder, ".profile");
        }

        public static string GetCommonConfigFilePath()
        {
            return GetConfigFilePath(ApplicationDataFolder, ".common");
        }

        public static string GetEnvironmentConfigFilePath(string environmentCode)
        {
            // For code "QA" the part is ".qa", giving "edn.qa.config"; a blank code gives the
            // plain "edn.config".
            return GetConfigFilePath(ApplicationDataFolder, ConvertToEnvironmentFileNamePart(environmentCode));
        }

        private static string ConvertToEnvironmentFileNamePart(string environmentCode)
        {
            // The code is lowercased, so "QA" and "qa" map to the same file.
            return environmentCode.IsBlank() ? string.Empty : string.Format(".{0}", environmentCode.ToLower());
        }
    }

}
