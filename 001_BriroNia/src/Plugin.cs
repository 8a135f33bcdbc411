using System.IO;
using System.Windows.Forms;
using System.Linq;
using KD.SDK;
using BriroNia.Classes;
using BriroNia.Forms;
using BriroNia.Utils;

namespace BriroNia
{
    /// <summary>
    /// La clase que llama el programa anfitrión: un método por orden, que recibe el bloque de
    /// parámetros de la llamada y trabaja sobre el objeto activo de la escena.
    /// </summary>
    public class Plugin
    {
        /// <summary>
        /// Las traducciones de la aplicación, en el idioma del anfitrión.
        /// </summary>
        public static Translations Traduce;

        /// <summary>
        /// Versión de las reglas de especiales (Config.Version).
        /// </summary>
        public static int Version = 2;

        private Appli _Appli;

        public Plugin(Appli appli)
        {
            _Appli = appli;
            Version = Config.Version;
            Traduce = new Translations("ESP", null, Config.PathTranslation) { Idioma = appli.GetLanguage() };
            CalculoEspecial.TraduceLados(appli, Traducciones);
        }

        private Translations Traducciones
        {
            get { return new Translations("ESP", null, Config.PathTranslation); }
        }

        /// <summary>
        /// Medidas del cajeo (encastre) del bloque activo; al aceptar se guardan en su descripción.
        /// </summary>
        public bool MedidasEncastre(int callParams)
        {
            int id = _Appli.Scene.GetActiveObject();
            using (var frm = new frmEncastreMedidas(_Appli, id, callParams))
            {
                if (frm.ShowDialog() != DialogResult.OK)
                    return false;
                CalculoEspecial.EstablecerDescripcionCajeo(_Appli, id, frm.LDER, frm.LENC, frm.LIZQ, frm.PENC, Traducciones, frm.TipoCasco, frm.TipoCajeo);
                return true;
            }
        }

        /// <summary>
        /// Medidas de la diagonal (chaflán) del bloque activo.
        /// </summary>
        public bool MedidasDiagonal(int callParams)
        {
            int id = _Appli.Scene.GetActiveObject();
            using (var frm = new frmDiagonalMedidas(_Appli, id, callParams))
            {
                if (frm.ShowDialog() != DialogResult.OK)
                    return false;
                CalculoEspecial.EstablecerDescripcionDiagonal(_Appli, id, frm.LI, frm.LD, frm.D, frm.AG, Traducciones);
                return true;
            }
        }

        /// <summary>
        /// Medidas de la viga del bloque activo.
        /// </summary>
        public bool MedidasViga(int callParams)
        {
            int id = _Appli.Scene.GetActiveObject();
            using (var frm = new frmVigaMedidas(_Appli, id, callParams))
            {
                if (frm.ShowDialog() != DialogResult.OK)
                    return false;
                CalculoEspecial.EstablecerDescripcionViga(_Appli, id, frm.L, frm.P, frm.DT, frm.CustInfoViga);
                return true;
            }
        }

        /// <summary>
        /// Coloca o quita los especiales por dimensiones del objeto activo, une sus combinaciones y
        /// ejecuta las operaciones especiales de los bloques que se acaban de colocar.
        /// </summary>
        public bool ColocarEspeciales(int callParams)
        {
            int id = _Appli.Scene.GetActiveObject();
            CalculoEspecial calculo = Calculo(id);
            if (calculo == null)
                return false;
            calculo.ProcesaObjetoYColocaEspecial(id);
            // Los bloques que ya ejecutaron su operación al colocar el especial cuentan como colocados.
            string estadoAnterior = new SceneCustomInfoState(_Appli).GetCurrentObjectState(id);
            calculo.Combinaciones(id);
            calculo.ProcesaObjetoEjecutaOperacionesEspeciales(id, estadoAnterior);
            SpecialOperationInvoke.AppliKD = _Appli;
            SpecialOperationInvoke.CheckAndRestoreInfoPrice(id);
            return true;
        }

        /// <summary>
        /// Coloca o quita los especiales de todos los objetos de la escena.
        /// </summary>
        public bool ColocarEspecialesEscena(int callParams)
        {
            CalculoEspecial calculo = Calculo(_Appli.Scene.GetActiveObject());
            if (calculo == null)
                return false;
            calculo.ProcesarObjetosYColocarEspeciales();
            return true;
        }

        /// <summary>
        /// El cálculo sobre el catálogo del objeto (el fichero de ese nombre en la carpeta Catalogs),
        /// abierto con la primera de las claves guardadas que lo abre.
        /// </summary>
        private CalculoEspecial Calculo(int id)
        {
            string fichero = QuaneRix.Application.Environment.Location + "Catalogs" + Path.DirectorySeparatorChar
                + _Appli.Scene.ObjectGetInfo(id, SceneEnum.ObjectInfo.objectCatalogName);
            foreach (string clave in new[] { "" }.Concat(Config.Claves))
            {
                if (_Appli.Catalog.FileLoad(fichero, clave))
                    return new CalculoEspecial(_Appli, fichero, clave);
            }
            return null;
        }

        /// <summary>
        /// Claves de los catálogos cifrados.
        /// </summary>
        public void Claves(int callParams)
        {
            using (var frm = new frmPasswords())
            {
                frm.ShowDialog();
            }
        }

        /// <summary>
        /// Traducción de los textos de la aplicación.
        /// </summary>
        public void Traducir(int callParams)
        {
            using (var frm = new frmTranslator(_Appli, callParams))
            {
                frm.ShowDialog();
            }
        }
    }
}
