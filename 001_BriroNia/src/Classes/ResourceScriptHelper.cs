/*
 * Exports the catalog resource of the last object in the scene to a file in the application's temp
 * folder, then reads "key=value" entries from that file. The constructor sets the catalog name and
 * file path once, and ResourceData uses both later. If the file has vanished by the time
 * ResourceData is called, it exports the resource again.
 */
namespace BriroNia.Classes
{
    using KD.SDK;
    using System;
    using System.IO;
    using System.Linq;

    public class ResourceScriptHelper
    {
        private Appli _Appli;
        private string _ObjectCatName;
        private string _Resource;
        private string _ResourceFile;
        private bool _ExportOK;

        /// <summary>Determina si el fichero rsh existe.</summary>
        public bool RshFileExists { get { return System.IO.File.Exists(_ResourceFile); } }
        /// <summary>Determina si el fichero rsh se ha exportado correctamente.</summary>
        public bool ExportOK { get { return _ExportOK; } set { _ExportOK = value; } }

        public ResourceScriptHelper(Appli appli, string resource)
        {
            _Appli = appli;
            _Resource = resource;
            _ExportOK = false;

            String tempPath = appli.AppliGetInfo(KD.SDK.AppliEnum.Info.appliTempFolder);

            // The resource name is appended directly, so the folder path needs a trailing
            // backslash to form a valid file path.
            if (!tempPath.EndsWith("\\"))
            {
                tempPath += "\\";
            }

            // A leftover copy is deleted first; otherwise ResourceData could read an old file even
            // when this export fails.
            if (System.IO.File.Exists(tempPath + resource))
            {
                System.IO.File.Delete(tempPath + resource);
            }

            // The catalog name is stored so ResourceData can repeat the export with the same name.
            _ObjectCatName = _Appli.Scene.ObjectGetInfo((int) KD.SDK.SceneEnum.SpecialObject.objectLast, KD.SDK.SceneEnum.ObjectInfo.objectCatalogName);
            _ExportOK = appli.CatalogExportResourceFromName(_ObjectCatName, tempPath + resource, false);
            _ResourceFile = tempPath + resource;
        }

        public string ResourceData(string data)
        {
            var value = "";
            var rshOK = System.IO.File.Exists(_ResourceFile);
            // A failed or missing export is retried here, and it counts as success only if the
            // file then exists.
            if (!rshOK)
            {
                rshOK = _Appli.CatalogExportResourceFromName(_ObjectCatName, _ResourceFile, false);
                if (rshOK)
                {
                    rshOK = System.IO.File.Exists(_ResourceFile);
                }
            }

            if (rshOK)
            {
                // Lines are matched on the prefix "key=". For example, data "Width" matches
                // "Width=600" but not "WidthMax=1".
                var lines = System.IO.File.ReadAllLines(_ResourceFile).ToList().Where(x => x.StartsWith(data + "=")).ToList();
                // Given "Width=600" and "Width=700", the result is "600" and "700", each followed
                // by a newline. If there is no match or no file, the result stays empty.
                if (lines.Count > 1)
                {
                    for (int i = 0; i < lines.Count; i++)
                    {
                        // Only the leading "key=" is stripped.
                        value = value + lines[i].Substring(data.Length + 1) + Environment.NewLine;
                    }
                }
                else if (lines.Count == 1)
                {
                    value = lines[0].Substring(data.Length + 1);
                }
            }

            return value;
        }
    }
}
