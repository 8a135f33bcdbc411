using System.IO;

namespace BriroNia.Utils
{
    public static class Interface
    {
        /// <summary>
        /// Fichero donde un diálogo guarda el croquis del bloque: en la carpeta temporal del
        /// anfitrión, con el id del bloque.
        /// </summary>
        public static string ConstruyeNombreFichero(KD.SDK.Appli appli, int id)
        {
            return Path.Combine(appli.AppliGetInfo(KD.SDK.AppliEnum.Info.appliTempFolder), "croquis_" + id + ".png");
        }
    }
}
