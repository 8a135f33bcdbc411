namespace BriroNia.Classes
{
    /// <summary>
    /// Variables del plug-in guardadas en la información propia de un objeto de la escena.
    /// </summary>
    public static class SceneExtensions
    {
        public static bool GuardarVariable(this KD.SDK.Scene escena, int idObjeto, string valor, string clave)
        {
            return escena.ObjectSetCustomInfo(idObjeto, valor, clave);
        }

        public static string RecuperarVariable(this KD.SDK.Scene escena, int idObjeto, string clave)
        {
            return escena.ObjectGetCustomInfo(idObjeto, clave);
        }
    }
}
