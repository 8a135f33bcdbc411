/*
 * Resolves the catalogs folder for the application from an INI file that sits beside the
 * executable. The constructor loads that file into _SpaceIni. CatalogsNetDir and CatalogsLocalDir
 * read the CatalogsDir key from the Remote and VelleRel sections. CatalogsDir prefers the remote
 * folder when a file can be written and deleted there, and otherwise falls back to the local one.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace QuaneRix.Application
{
    public class Environment
    {
        /// <summary>
        /// Parsed INI data, set once by _Ctor and read by the catalog directory properties.
        /// </summary>
        Utilities.IniData _SpaceIni;

        public string CatalogsDir
        {
            get
            {
                try
                {
                    string remoteDir = CatalogsNetDir;
                    // Writability probe: a test.txt file is created and then removed in the remote
                    // folder, and a failure of either step picks the local folder instead.
                    try
                    {
                        File.WriteAllText(remoteDir + @"\test.txt", "test");
                        File.Delete(remoteDir + @"\test.txt");

                        return remoteDir;
                    }
                    catch
                    {
                        return CatalogsLocalDir;
                    }
                }
                catch
                {
                    return string.Empty;
                }
            }
        }
        public string CatalogsLocalDir
        {
            get
            {
                try
                {
                    // A trailing separator is appended: "D:\Catalogs" becomes "D:\Catalogs\". Any
                    // error while reading the key gives an empty string.
                    return _SpaceIni["VelleRel"]["CatalogsDir"] + Path.DirectorySeparatorChar;
                }
                catch
                {
                    return string.Empty;
                }
            }
        }
        public string CatalogsNetDir
        {
            get
            {
                try
                {
                    return _SpaceIni["Remote"]["CatalogsDir"] + Path.DirectorySeparatorChar;
                }
                catch
                {
                    return string.Empty;
                }
            }
        }
        /// <summary>
        /// Executable folder with a trailing separator: "C:\Plugin\app.exe" gives "C:\Plugin\".
        /// </summary>
        public static string Location
        {
            get
            {
                return Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath) + Path.DirectorySeparatorChar;
            }
        }
        public Environment()
        {
            _Ctor("Space.ini");
        }
        public Environment(string rutaSpaceIni)
        {
            _Ctor(rutaSpaceIni);
        }
        private void _Ctor(string rutaSpaceIni)
        {
            // The INI name is resolved against the executable folder, so "Space.ini" becomes, for
            // example, "C:\Plugin\Space.ini".
            string path = Location;

            _SpaceIni = new Utilities.IniData (path + rutaSpaceIni);
        }
    }
}
