using System.Linq;
using QuaneRix.Utilities;

namespace QuaneRix
{
    /// <summary>
    /// The scene export, as the plug-in and the document program open it.
    /// </summary>
    public class Scene : SceneXmlHelper
    {
        public Scene(int modo, string ruta) : base(ruta)
        {
        }

        public string SetupFullFileName
        {
            get { return RutaSetupFullFileName; }
        }

        /// <summary>
        /// Summed Dx·Dy·Dz·Quantity of the furniture items (topic 0), in the scene's units.
        /// </summary>
        public double MueblesVolumen
        {
            get { return Volumen("0"); }
        }

        /// <summary>
        /// Summed Dx·Dy·Dz·Quantity of the appliances (topic 3), in the scene's units.
        /// </summary>
        public double ElectroVolumen
        {
            get { return Volumen("3"); }
        }

        private double Volumen(string topic)
        {
            return Articulos.Where(x => x.Topic == topic).Sum(x => x.Ancho * x.Fondo * x.Alto * x.Cantidad);
        }
    }
}
