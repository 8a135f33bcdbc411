/*
 * Lets the user split a unit's width between an insert and one side, and enter the insert depth,
 * in text boxes laid over a plan picture. Load translates the caption, moves the boxes onto the
 * picture, zeroes them, fills the caption and loads the picture. Leaving either length box sets
 * the other to the remaining width, and DatosValidos checks the pair before callers read the
 * properties.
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
    public partial class ucMedidasEncastreCentralRincon : System.Windows.Forms.UserControl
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

        public ucMedidasEncastreCentralRincon()
        {
            InitializeComponent();
        }

        public ucMedidasEncastreCentralRincon(string anchuraMueble, KD.SDK.Appli appli = null)
        {
            InitializeComponent();
         
            _AnchoMueble = anchuraMueble;
            int.TryParse(_AnchoMueble, out _AnchoMuebleInt);
            _Appli = appli;
        }

        private void ucMedidasEncastreCentralRincon_Load(object sender, EventArgs e)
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
            
            tbLongLadoDerecho.Text = "0";
            tbLongEncastre.Text = "0";
            tbFondoEncastre.Text = "0";

            tbLongLadoDerecho.TextAlign = HorizontalAlignment.Right;
            tbLongEncastre.TextAlign = HorizontalAlignment.Right;
            tbFondoEncastre.TextAlign = HorizontalAlignment.Right;
           
            //Cargar valores del ancho del inferior
            if (string.IsNullOrEmpty(_TextoAnchuraMueble))
            {
                // Only the first call captures the template, so the slot is never filled from
                // already formatted text.
                _TextoAnchuraMueble = lAnchuraMm.Text;
            }

            lAnchuraMm.Text = string.Format(_TextoAnchuraMueble, _AnchoMueble);
        }

        private void CargarImagenes()
        {
            if (File.Exists(Utils.Config.PathImagesResources + "plantaEncastreCentralLAbiertaNeutro.jpg"))
            {
                pbImagen.Image = Image.FromFile(Utils.Config.PathImagesResources + "plantaEncastreCentralLAbiertaNeutro.jpg");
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
            tbLongLadoDerecho.Parent = pbImagen;
        }

        /// <summary>
        /// The data is valid only when insert + right equals the width and insert, right and depth
        /// are all positive. For example, width 900 with 600 and 300 and depth 500 passes, while a
        /// box that does not parse reads as 0 and fails.
        /// </summary>
        public bool DatosValidos(out string msjError)
        {
            //Validación 1: que los valores de los lados existan
            bool datosValidos = _AnchoMuebleInt == LENCInt + LDERInt
                && (LENCInt > 0 && LDERInt > 0 && PENCInt > 0);
            msjError = "";
            if (!datosValidos)
            {
                msjError = "Los datos del encastre no son correctos.";
            }

            return datosValidos;
        }

        /// <summary>
        /// Setting Text does not raise Leave, so the values are stored as given without balancing,
        /// and the caller must keep them consistent.
        /// </summary>
        public void EstablecerDimensiones(string VARLAgu, string VARLDer, string VARPagu)
        {
            LENC = VARLAgu;
            LDER = VARLDer;
            PENC = VARPagu;
        }

        private void tbMedidas_Leave(object sender, EventArgs e)
        {
            // One length always derives from the other. For example, with width 900, typing 600 as
            // the insert sets the right side to 300. A value above the width makes the other
            // negative, which DatosValidos rejects. The depth box matches no case.
            switch (((TextBox)sender).Name)
            {
                case "tbLongLadoDerecho":
                    LENCInt = _AnchoMuebleInt - LDERInt;
                    break;
                case "tbLongEncastre":
                    LDERInt = _AnchoMuebleInt - LENCInt;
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

        public string LDER
        {
            get { return tbLongLadoDerecho.Text; }
            set { tbLongLadoDerecho.Text = value; }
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
        public int LDERInt
        {
            get { int result; int.TryParse(tbLongLadoDerecho.Text, out result); return result; }
            set { tbLongLadoDerecho.Text = value.ToString(); }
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
