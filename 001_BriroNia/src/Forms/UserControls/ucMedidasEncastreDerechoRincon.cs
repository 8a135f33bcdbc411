/*
 * Collects left side, encastre and right side lengths plus an encastre depth, where the three
 * lengths must add up to a total width given to the constructor as text. Load translates the width
 * label, moves the boxes onto the picture box, resets every box to 0, shows the width and loads
 * the plan image if its file exists. Leaving a length box recomputes another length to keep the
 * sum, and DatosValidos checks the sum and the signs.
 */
using System;
using System.Windows.Forms;

using KD.SDK;

using BriroNia.Utils;

namespace BriroNia.Forms.UserControls {
    public partial class ucMedidasEncastreDerechoRincon : UserControl {
        // ----------------------------------------------------------------------------------------
        private string _AnchoMueble;
        /// <summary>
        /// Stays 0 if the width text is not an integer or the parameterless constructor was used;
        /// every recomputation in tbMedidas_Leave subtracts from it.
        /// </summary>
        private int _AnchoMuebleInt;
        /// <summary>
        /// Taken from the label on the first CargarValores call, so a later call formats from the
        /// template rather than from text that already holds the width.
        /// </summary>
        private string _TextoAnchuraMueble;
        private Appli _Appli;

        public string LIZQ { get { return tbLongLadoIzquierdo.Text; } set { tbLongLadoIzquierdo.Text = value; } }
        public string LDER { get { return tbLongLadoDerecho.Text; } set { tbLongLadoDerecho.Text = value; } }
        public string LENC { get { return tbLongEncastre.Text; } set { tbLongEncastre.Text = value; } }
        public string PENC { get { return tbFondoEncastre.Text; } set { tbFondoEncastre.Text = value; } }

        /// <summary>
        /// Empty or non-numeric text reads as 0, which tbMedidas_Leave treats as not filled; the
        /// setter changes Text without raising Leave, so recomputations do not cascade.
        /// </summary>
        public int LIZQInt { get { int retint; int.TryParse(tbLongLadoIzquierdo.Text, out retint); return retint; } set { tbLongLadoIzquierdo.Text = value.ToString(); } }
        public int LDERInt { get { int retint; int.TryParse(tbLongLadoDerecho.Text, out retint); return retint; } set { tbLongLadoDerecho.Text = value.ToString(); } }
        public int LENCInt { get { int retint; int.TryParse(tbLongEncastre.Text, out retint); return retint; } set { tbLongEncastre.Text = value.ToString(); } }
        public int PENCInt { get { int retint; int.TryParse(tbFondoEncastre.Text, out retint); return retint; } set { tbFondoEncastre.Text = value.ToString(); } }

        //-----------------------------------------------------------------------------------------
        public ucMedidasEncastreDerechoRincon() {
            InitializeComponent();
        }

        public ucMedidasEncastreDerechoRincon(string anchuraMueble, Appli appli = null) {
            InitializeComponent();
            
            _AnchoMueble = anchuraMueble;
            int.TryParse(_AnchoMueble, out _AnchoMuebleInt);

            _Appli = appli;
        }

        //-----------------------------------------------------------------------------------------
        private void ucMedidasEncastreDerechoRincon_Load(object sender, EventArgs e) {
            // Translation must come before CargarValores, which captures the label's current text
            // as its format template.
            CargarTraducciones();

            AnidarComponentesEnPbImagen();

            CargarValores();
            CargarImagenes();
        }

        /// <summary>
        /// Resetting every box to "0" discards values written before Load, so EstablecerDimensiones
        /// only has lasting effect once the control has loaded.
        /// </summary>
        private void CargarValores() {
            // Iniciar todos los campos a 0 por defecto.
            tbLongLadoIzquierdo.Text = "0";
            tbLongEncastre.Text = "0";
            tbLongLadoDerecho.Text = "0";
            tbFondoEncastre.Text = "0";

            tbLongLadoIzquierdo.TextAlign = HorizontalAlignment.Right;
            tbLongEncastre.TextAlign = HorizontalAlignment.Right;
            tbLongLadoDerecho.TextAlign = HorizontalAlignment.Right;
            tbFondoEncastre.TextAlign = HorizontalAlignment.Right;

            if (string.IsNullOrEmpty(_TextoAnchuraMueble)) {
                _TextoAnchuraMueble = lAnchuraMm.Text;
            }

            // Establecemos los valores en los controles correspondientes para la anchura. 
            lAnchuraMm.Text = string.Format(_TextoAnchuraMueble, _AnchoMueble);
        }

        private void CargarImagenes() {
            if (System.IO.File.Exists(Config.PathImagesResources + "plantaEncastreDerechoLAbiertaNeutro.jpg")) {
                pbImagen.Image = System.Drawing.Image.FromFile(Config.PathImagesResources + "plantaEncastreDerechoLAbiertaNeutro.jpg");
                // The image holds its file until it is disposed, with the control, whose picture
                // box has already let it go by then.
                var imagen = pbImagen.Image;
                Disposed += (s, e) => imagen.Dispose();
            }
        }

        private void AnidarComponentesEnPbImagen() {
            // Parenting to the picture box lets these controls paint over the image, and the
            // label's transparent background then shows the image; positions keep their meaning
            // because pbImagen is docked at (0, 0).
            lAnchuraMm.Parent = pbImagen;
            tbFondoEncastre.Parent = pbImagen;
            tbLongEncastre.Parent = pbImagen;
            tbLongLadoDerecho.Parent = pbImagen;
            tbLongLadoIzquierdo.Parent = pbImagen;
        }

        // -----------------------------------------------------------------------------------------
        public bool DatosValidos(out string msjError) {
            bool res = true;

            // Right may be 0, but left, encastre and depth must be positive; width 1200 with left
            // 400, encastre 600, right 200 passes, as does 600, 600, 0, while 400, 600, 0 fails
            // the sum.
            if ((_AnchoMuebleInt != LIZQInt + LENCInt + LDERInt) 
             || ((LIZQInt <= 0) || (LENCInt <= 0) || (LDERInt < 0) || (PENCInt <= 0)))
            {
                msjError = "Los datos del encastre no son correctos.";
                res = false;
            }
            else {
                msjError = "";
            }

            return res;
        }

        // -----------------------------------------------------------------------------------------
        public void EstablecerDimensiones(string VARLAgu, string VARLIzq, string VARLDer, string VARPagu) {
            // The first argument is the encastre length, not the left side; the strings are
            // written unparsed and no Leave recomputation runs.
            LENC = VARLAgu;
            LIZQ = VARLIzq;
            LDER = VARLDer;
            PENC = VARPagu;
        }

        // -----------------------------------------------------------------------------------------
        private void tbMedidas_Leave(object sender, EventArgs e) {
            switch (((TextBox)sender).Name) {
                case "tbLongLadoIzquierdo":
                    // This reduces to LENCInt != 0: a known encastre makes the right side the
                    // remainder (width 1200, encastre 600, left 400 gives right 200); otherwise a
                    // non-zero right makes the encastre the remainder, and with both 0 nothing
                    // changes. Results are not clamped and can be negative; tbFondoEncastre has no
                    // case.
                    if ((LENCInt != 0 && LDERInt != 0) || (LDERInt == 0 && LENCInt != 0)) {
                        LDERInt = _AnchoMuebleInt - LENCInt - LIZQInt;
                    }
                    else {
                        if (LENCInt == 0 && LDERInt != 0) {
                            LENCInt = _AnchoMuebleInt - LDERInt - LIZQInt;
                        }
                    }
                    break;
                case "tbLongLadoDerecho":
                    // Mirror of the left-side case, recomputing the left side when the encastre is
                    // set, otherwise the encastre.
                    if ((LENCInt != 0 && LIZQInt != 0) || (LIZQInt == 0 && LENCInt != 0)) {
                        LIZQInt = _AnchoMuebleInt - LENCInt - LDERInt;
                    }
                    else {
                        if (LENCInt == 0 && LIZQInt != 0) {
                            LENCInt = _AnchoMuebleInt - LIZQInt - LDERInt;
                        }
                    }
                    break;
                case "tbLongEncastre":
                    // With both sides filled the right is kept and the left absorbs the change
                    // (width 1200, right 200, new encastre 700 gives left 300); with one side 0,
                    // that side is recomputed.
                    if ((LDERInt != 0) && (LIZQInt != 0)) {
                        LIZQInt = _AnchoMuebleInt - LENCInt - LDERInt;
                    }
                    else {
                        if ((LDERInt == 0) && (LIZQInt != 0)) {
                            LDERInt = _AnchoMuebleInt - LENCInt - LIZQInt;
                        }
                        else {
                            if ((LIZQInt == 0) && (LDERInt != 0)) {
                                LIZQInt = _AnchoMuebleInt - LENCInt - LDERInt;
                            }
                        }
                    }
                    break;
            }
        }

        // -----------------------------------------------------------------------------------------
        private void CargarTraducciones() {
            if (_Appli != null) {
                // The translated text becomes the format template in CargarValores, so it needs a
                // {0} placeholder for the width to appear.
                var traducciones = new Translations("ESP", null, Config.PathTranslation);

                lAnchuraMm.Text = traducciones.RecuperaTexto(traducciones.ValoresBase[BriroNia.Classes.Constantes.CTRL_LANCHURAMM_INT], _Appli.GetLanguage());
            }
        }
    }
}
