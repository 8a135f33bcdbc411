/*
 * Lets the user split a unit's width between a side and an insert, and enter the insert depth, in
 * text boxes laid over a plan picture. Load translates the caption, moves the boxes onto the
 * picture, zeroes them, fills the caption and loads the picture. Leaving either length box sets
 * the other to the remaining width, and DatosValidos checks the values before callers read them
 * through the properties.
 */
using BriroNia.Classes;
using BriroNia.Utils;
using KD.SDK;
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace BriroNia.Forms.UserControls
{
    public partial class ucMedidasEncastreDerecho : System.Windows.Forms.UserControl
    {
        #region Variables

        private string _AnchoMueble;
        /// <summary>
        /// Holds the parsed width, or 0 when the text is not an integer; with 0, no entry can be
        /// valid.
        /// </summary>
        private int _AnchoMuebleInt;
        private string _TextoAnchuraMueble;
        private KD.SDK.Appli _Appli;
        
        #endregion

        #region Métodos

        public ucMedidasEncastreDerecho()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The application may be null, which skips translation.
        /// </summary>
        public ucMedidasEncastreDerecho(string anchoMueble, KD.SDK.Appli appli)
        {
            InitializeComponent();
         
            _AnchoMueble = anchoMueble;
            int.TryParse(_AnchoMueble, out _AnchoMuebleInt);
            _Appli = appli;
        }

        private void ucMedidasEncastreDerecho_Load(object sender, EventArgs e)
        {
            //Traducimos
            CargarTraducciones();

            //Carga de valores
            AnidarComponentesEnPbImagen();
            // This runs after translation because it takes the label's current text as the {0}
            // template; a later translation would overwrite the formatted width.
            CargarValores();
            CargarImagenes();
        }

        private void CargarValores()
        {
            tbLongLado.Text = "0";
            tbLongEncastre.Text = "0";
            tbFondoEncastre.Text = "0";

            tbLongLado.TextAlign = HorizontalAlignment.Right;
            tbLongEncastre.TextAlign = HorizontalAlignment.Right;
            tbFondoEncastre.TextAlign = HorizontalAlignment.Right;
            
            //Cargar valores del ancho del inferior
            if (string.IsNullOrEmpty(_TextoAnchuraMueble))
            {
                // Only the first call captures the template; for example, "Anchura: {0} mm." with
                // width "1000" becomes "Anchura: 1000 mm.".
                _TextoAnchuraMueble = lAnchuraMm.Text;
            }

            lAnchuraMm.Text = string.Format(_TextoAnchuraMueble, _AnchoMueble);
        }

        private void CargarImagenes()
        {
            if (File.Exists(Utils.Config.PathImagesResources + "plantaEncastreDerechoNeutro.jpg"))
            {
                pbImagen.Image = Image.FromFile(Utils.Config.PathImagesResources + "plantaEncastreDerechoNeutro.jpg");
                // The image holds its file until it is disposed, with the control, whose picture
                // box has already let it go by then.
                var imagen = pbImagen.Image;
                Disposed += (s, e) => imagen.Dispose();
            }
        }

        private void AnidarComponentesEnPbImagen()
        {
            lAnchuraMm.Parent = pbImagen;
            tbFondoEncastre.Parent = pbImagen;
            tbLongEncastre.Parent = pbImagen;
            tbLongLado.Parent = pbImagen;
        }

        /// <summary>
        /// The data is valid only when the side (LIZQ) plus the insert equals the width and all
        /// three values are positive. For example, width 1000 with 400 and 600 and depth 500
        /// passes, while a box that does not parse reads as 0 and fails.
        /// </summary>
        public bool DatosValidos(out string msjError)
        {
            //Validación 1: que los valores de los lados existan
            bool datosValidos = _AnchoMuebleInt == LIZQInt + LENCInt
                && (LIZQInt > 0 && LENCInt > 0 && PENCInt > 0);
            msjError = "";
            if (!datosValidos)
            {
                msjError = "Los datos del encastre no son correctos.";
            }

            return datosValidos;
        }

        /// <summary>
        /// Setting Text does not raise Leave, so no balancing runs and the caller must pass
        /// consistent values.
        /// </summary>
        public void EstablecerDimensiones(string VARLAgu, string VARLIzq, string VARPagu)
        {
            LENC = VARLAgu;
            LIZQ = VARLIzq;
            PENC = VARPagu;
        }

        private void tbMedidas_Leave(object sender, EventArgs e)
        {
            // For example, with width 1000, typing 400 in tbLongLado sets the insert to 600. A
            // value above the width makes the other negative, which DatosValidos rejects. The
            // depth box has no Leave handler, so it never enters here.
            switch (((TextBox)sender).Name)
            {
                case "tbLongLado":
                    LENCInt = _AnchoMuebleInt - LIZQInt;
                    break;
                case "tbLongEncastre":
                    LIZQInt = _AnchoMuebleInt - LENCInt;
                    break;
            }
           
        }

        /// <summary>
        /// The caption is fetched in the application's language by its constant key; the width
        /// shows only if that text keeps a {0} slot.
        /// </summary>
        private void CargarTraducciones()
        {
            if (_Appli != null)
            {
                Translations translations = new Translations("ESP", null, Utils.Config.PathTranslation);
                lAnchuraMm.Text = translations.RecuperaTexto(translations.ValoresBase[Constantes.CTRL_LANCHURAMM_INT], _Appli.GetLanguage());
                
            }
        }
        #endregion
        #region Propiedades

        /// <summary>
        /// LIZQ reads and writes tbLongLado, the only side box.
        /// </summary>
        public string LIZQ
        {
            get { return tbLongLado.Text; }
            set { tbLongLado.Text = value; }
        }

        public string LENC
        {
            get { return tbLongEncastre.Text; }
            set { tbLongEncastre.Text = value; }
        }

        public string PENC
        {
            get { return tbFondoEncastre.Text; }
            set { tbFondoEncastre.Text = value; }
        }

        #endregion

        #region PropiedadesInt

        /// <summary>
        /// Each getter gives 0 for empty, non-numeric or out-of-range text, and each setter writes
        /// the decimal string into the box.
        /// </summary>
        public int LIZQInt
        {
            get { int result; int.TryParse(tbLongLado.Text, out result); return result; }
            set { tbLongLado.Text = value.ToString(); }
        }

        public int LENCInt
        {
            get { int result; int.TryParse(tbLongEncastre.Text, out result); return result; }
            set { tbLongEncastre.Text = value.ToString(); }
        }
        public int PENCInt
        {
            get { int result; int.TryParse(tbFondoEncastre.Text, out result); return result; }
            set { tbFondoEncastre.Text = value.ToString(); }
        }
        #endregion
    }
}
