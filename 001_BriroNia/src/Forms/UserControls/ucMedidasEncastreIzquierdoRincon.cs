/*
 * Collects left side, encastre and right side lengths and an encastre depth, where the three
 * lengths must sum to a total width given to the constructor as text. On Load it translates the
 * width label, parents the boxes to the picture box, zeroes every box, shows the width and loads
 * the plan image if present. Leaving a length box rewrites one other length to keep the sum, and
 * DatosValidos checks it with the signs.
 */
using System;
using System.IO;
using System.Windows.Forms;

using KD.SDK;

using BriroNia.Classes;
using BriroNia.Utils;

namespace BriroNia.Forms.UserControls {
    public partial class ucMedidasEncastreIzquierdoRincon : UserControl {
        // ----------------------------------------------------------------------------------------
        private string _AnchoMueble;
        /// <summary>
        /// Parsed once in the constructor; 0 for non-integer width text or the parameterless
        /// constructor, and the base of every remainder in tbMedidas_Leave.
        /// </summary>
        private int _AnchoMuebleInt;
        /// <summary>
        /// Captured from the label on the first CargarValores call, so later calls format from the
        /// template rather than from substituted text.
        /// </summary>
        private string _TextoAnchuraMueble;
        private Appli _Appli;

        public string LIZQ { get { return tbLongLadoIzquierdo.Text; } set { tbLongLadoIzquierdo.Text = value; } }
        public string LDER { get { return tbLongLadoDerecho.Text; } set { tbLongLadoDerecho.Text = value; } }
        public string LENC { get { return tbLongEncastre.Text; } set { tbLongEncastre.Text = value; } }
        public string PENC { get { return tbFondoEncastre.Text; } set { tbFondoEncastre.Text = value; } }

        /// <summary>
        /// A blank or non-numeric box reads as 0, which tbMedidas_Leave treats as empty; the setter
        /// changes Text without raising Leave, so one recomputation never triggers another.
        /// </summary>
        public int LIZQInt { get { int retint; int.TryParse(tbLongLadoIzquierdo.Text, out retint); return retint; } set { tbLongLadoIzquierdo.Text = value.ToString(); } }
        public int LDERInt { get { int retint; int.TryParse(tbLongLadoDerecho.Text, out retint); return retint; } set { tbLongLadoDerecho.Text = value.ToString(); } }
        public int LENCInt { get { int retint; int.TryParse(tbLongEncastre.Text, out retint); return retint; } set { tbLongEncastre.Text = value.ToString(); } }
        public int PENCInt { get { int retint; int.TryParse(tbFondoEncastre.Text, out retint); return retint; } set { tbFondoEncastre.Text = value.ToString(); } }

        // ----------------------------------------------------------------------------------------
        public ucMedidasEncastreIzquierdoRincon()
        {
            InitializeComponent();
        }

        /// <summary>
        /// With appli null, CargarTraducciones does nothing and the designer text stays as the
        /// template.
        /// </summary>
        public ucMedidasEncastreIzquierdoRincon(string anchuraMueble, Appli appli = null) {
            InitializeComponent();

            _AnchoMueble = anchuraMueble;
            int.TryParse(_AnchoMueble, out _AnchoMuebleInt);

            _Appli = appli;
        }

        // ----------------------------------------------------------------------------------------
        private void ucMedidasEncastreIzquierdoRincon_Load(object sender, EventArgs e) {
            // Order matters: CargarValores uses the label text present at that point as its format
            // template.
            CargarTraducciones();

            AnidarComponentesEnPbImagen();

            CargarValores();
            CargarImagenes();
        }

        /// <summary>
        /// Zeroing all boxes here overwrites anything set through EstablecerDimensiones before the
        /// control loaded.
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
            if (System.IO.File.Exists(Config.PathImagesResources + "plantaEncastreIzquierdoLAbiertaNeutro.jpg")) {
                pbImagen.Image = System.Drawing.Image.FromFile(Config.PathImagesResources + "plantaEncastreIzquierdoLAbiertaNeutro.jpg");
                // The image holds its file until it is disposed, with the control, whose picture
                // box has already let it go by then.
                var imagen = pbImagen.Image;
                Disposed += (s, e) => imagen.Dispose();
            }
        }

        private void AnidarComponentesEnPbImagen() {
            // With pbImagen as parent, docked at (0, 0), the controls sit over the image at the
            // same positions.
            lAnchuraMm.Parent = pbImagen;
            tbFondoEncastre.Parent = pbImagen;
            tbLongEncastre.Parent = pbImagen;
            tbLongLadoIzquierdo.Parent = pbImagen;
            tbLongLadoDerecho.Parent = pbImagen;
        }

        // ----------------------------------------------------------------------------------------
        public bool DatosValidos(out string msjError) {
            bool res = true;

            // The left side has no sign check of its own and is held only by the sum, while
            // encastre, right and depth must be positive; with a positive depth, width 1200 with
            // 0, 700, 500 passes, 500, 700, 0 fails.
            if ((_AnchoMuebleInt != LIZQInt + LENCInt + LDERInt) 
             || ((LENCInt <= 0) || (LDERInt <= 0) || (PENCInt <= 0))) {
                msjError = "Los datos del encastre no son correctos.";
                res = false;
            }
            else {
                msjError = "";
            }

            return res;
        }

        // ----------------------------------------------------------------------------------------
        public void EstablecerDimensiones(string VARLAgu, string VARLIzq, string VARLDer, string VARPagu) {
            // Argument order is encastre, left, right, depth; the strings are stored unparsed and
            // no Leave logic runs.
            LENC = VARLAgu;
            LIZQ = VARLIzq;
            LDER = VARLDer;
            PENC = VARPagu;
        }

        // -----------------------------------------------------------------------------------------
        private void tbMedidas_Leave(object sender, EventArgs e) {
            switch (((TextBox)sender).Name) {
                case "tbLongLadoIzquierdo":
                    // Equivalent to LENCInt != 0, in which case the right becomes the remainder
                    // (width 1200, encastre 700, left 200 gives right 300); otherwise a non-zero
                    // right makes the encastre the remainder, and with both 0 nothing changes.
                    // Negative results are kept; tbFondoEncastre has no case.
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
                    // Same scheme mirrored: recompute the left side, or else the encastre.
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
                    // With both sides set the right stays and the left takes the difference (width
                    // 1200, right 300, encastre 800 gives left 100); a single zero side is the one
                    // recomputed.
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

        private void CargarTraducciones() {
            // The looked-up text replaces the label and then serves as the format template, so it
            // must contain {0} for the width to appear.
            if (_Appli != null) {
                var traducciones = new Translations("ESP", null, Config.PathTranslation);

                lAnchuraMm.Text = traducciones.RecuperaTexto(traducciones.ValoresBase[BriroNia.Classes.Constantes.CTRL_LANCHURAMM_INT],_Appli.GetLanguage());
            }
        }
    }
}
