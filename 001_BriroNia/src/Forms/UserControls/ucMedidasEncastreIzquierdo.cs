/*
 * Collects one side length, an encastre length and an encastre depth, where side plus encastre
 * must equal a total width given to the constructor as text. Load translates the width label,
 * moves the boxes onto the picture box, resets them to 0, shows the width and loads the plan image
 * if its file exists. Leaving either length box sets the other to the remainder, and DatosValidos
 * checks the sum and the signs.
 */
using System;
using System.IO;
using System.Windows.Forms;

using KD.SDK;

using BriroNia.Classes;
using BriroNia.Utils;

namespace BriroNia.Forms.UserControls {
    public partial class ucMedidasEncastreIzquierdo : UserControl {
        // ----------------------------------------------------------------------------------------
        private string _AnchoMueble;
        /// <summary>
        /// 0 when the width text does not parse; both Leave recomputations subtract from it.
        /// </summary>
        private int _AnchoMuebleInt;
        private string _TextoAnchuraMueble;
        private Appli _Appli;

        /// <summary>
        /// LDER maps to tbLongLado, the only side box in this control.
        /// </summary>
        public string LDER { get { return tbLongLado.Text; } set { tbLongLado.Text = value; } }
        public string LENC { get { return tbLongEncastre.Text; } set { tbLongEncastre.Text = value; } }
        public string PENC { get { return tbFondoEncastre.Text; } set { tbFondoEncastre.Text = value; } }

        /// <summary>
        /// Empty or non-numeric text reads as 0; setting Text does not raise Leave, so the two-way
        /// update in tbMedidas_Leave does not loop.
        /// </summary>
        public int LDERInt { get { int retint; int.TryParse(tbLongLado.Text, out retint); return retint; } set { tbLongLado.Text = value.ToString(); } }
        public int LENCInt { get { int retint; int.TryParse(tbLongEncastre.Text, out retint); return retint; } set { tbLongEncastre.Text = value.ToString(); } }
        public int PENCInt { get { int retint; int.TryParse(tbFondoEncastre.Text, out retint); return retint; } set { tbFondoEncastre.Text = value.ToString(); } }

        // ----------------------------------------------------------------------------------------
        public ucMedidasEncastreIzquierdo() {
            InitializeComponent();
        }

        /// <summary>
        /// appli has no default here but may be null, which skips translation.
        /// </summary>
        public ucMedidasEncastreIzquierdo(string anchoMueble, Appli appli) {
            InitializeComponent();

            _AnchoMueble = anchoMueble;
            int.TryParse(_AnchoMueble, out _AnchoMuebleInt);

            _Appli = appli;
        }

        // ----------------------------------------------------------------------------------------
        private void ucMedidasEncastreIzquierdo_Load(object sender, EventArgs e) {
            // Translation goes first because CargarValores takes the label's current text as its
            // format template.
            CargarTraducciones();

            AnidarComponentesEnPbImagen();

            CargarValores();
            CargarImagenes();
        }

        /// <summary>
        /// Any values written before Load are overwritten with "0" here.
        /// </summary>
        private void CargarValores() {
            // Iniciar todos los campos a 0 por defecto.
            tbLongLado.Text = "0";
            tbLongEncastre.Text = "0";
            tbFondoEncastre.Text = "0";

            tbLongLado.TextAlign = HorizontalAlignment.Right;
            tbLongEncastre.TextAlign = HorizontalAlignment.Right;
            tbFondoEncastre.TextAlign = HorizontalAlignment.Right;

            if (string.IsNullOrEmpty(_TextoAnchuraMueble)) {
                _TextoAnchuraMueble = lAnchuraMm.Text;
            }

            // Establecemos los valores en los controles correspondientes para la anchura. 
            lAnchuraMm.Text = string.Format(_TextoAnchuraMueble, _AnchoMueble);
        }

        private void CargarImagenes() {
            if (System.IO.File.Exists(Config.PathImagesResources + "plantaEncastreIzquierdoNeutro.jpg")) {
                pbImagen.Image = System.Drawing.Image.FromFile(Config.PathImagesResources + "plantaEncastreIzquierdoNeutro.jpg");
                // The image holds its file until it is disposed, with the control, whose picture
                // box has already let it go by then.
                var imagen = pbImagen.Image;
                Disposed += (s, e) => imagen.Dispose();
            }
        }

        /// <summary>
        /// With pbImagen as parent, docked at (0, 0), the controls draw over the image at unchanged
        /// positions.
        /// </summary>
        private void AnidarComponentesEnPbImagen() {
            lAnchuraMm.Parent = pbImagen;
            tbFondoEncastre.Parent = pbImagen;
            tbLongEncastre.Parent = pbImagen;
            tbLongLado.Parent = pbImagen;
        }

        // ----------------------------------------------------------------------------------------
        public bool DatosValidos(out string msjError) {
            bool res = true;

            // All three values must be positive and side plus encastre must equal the width: width
            // 900 with side 300 and encastre 600 passes, 300 and 500 fails.
            if ((_AnchoMuebleInt != LDERInt + LENCInt) || ((LDERInt <= 0) || (LENCInt <= 0) || (PENCInt <= 0))) {
                msjError = "Los datos del encastre no son correctos.";
                res = false;
            }
            else {
                msjError = "";
            }

            return res;
        }

        // ----------------------------------------------------------------------------------------
        public void EstablecerDimensiones(string VARLAgu, string VARLDer, string VARPagu) {
            // The first argument is the encastre length, the second the side.
            LENC = VARLAgu;
            LDER = VARLDer;
            PENC = VARPagu;
        }

        // ----------------------------------------------------------------------------------------
        private void tbMedidas_Leave(object sender, EventArgs e) {
            // Each length box sets the other to the remainder: width 900 and side 300 give
            // encastre 600. Nothing is clamped, so a side above 900 yields a negative encastre;
            // tbFondoEncastre has no case.
            switch (((TextBox)sender).Name) {
                case "tbLongLado":
                    LENCInt = _AnchoMuebleInt - LDERInt;
                    break;
                case "tbLongEncastre":
                    LDERInt = _AnchoMuebleInt - LENCInt;
                    break;
            }
        }

        // ----------------------------------------------------------------------------------------
        private void CargarTraducciones() {
            // The translated text becomes the format template in CargarValores, so it needs a {0}
            // for the width to show.
            if (_Appli != null) {
                var traducciones = new Translations("ESP", null, Config.PathTranslation);

                lAnchuraMm.Text = traducciones.RecuperaTexto(traducciones.ValoresBase[BriroNia.Classes.Constantes.CTRL_LANCHURAMM_INT], _Appli.GetLanguage());
            }
        }
    }
}
