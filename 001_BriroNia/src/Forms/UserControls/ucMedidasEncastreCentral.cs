/*
 * Lets the user split a unit's width into a left side, an insert and a right side, and enter the
 * insert depth, in text boxes laid over a plan picture. Load translates the caption, moves the
 * boxes onto the picture, zeroes them, fills the caption and loads the picture. When a length box
 * loses focus, one other length is recomputed so that the three add up to the width. Callers check
 * DatosValidos before reading the values through the string or int properties.
 */
using BriroNia.Classes;
using BriroNia.Utils;
using KD.SDK;
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace BriroNia.Forms.UserControls
{
    public partial class ucMedidasEncastreCentral : System.Windows.Forms.UserControl
    {
        #region Variables

        private string _AnchoMueble;
        /// <summary>
        /// Holds the parsed width, or 0 when the text is not an integer; the lengths are solved and
        /// checked against it.
        /// </summary>
        private int _AnchoMuebleInt;
        /// <summary>
        /// Holds the caption template with its {0} slot, so the slot is filled from the template
        /// and not from text that is already formatted.
        /// </summary>
        private string _TextoAnchuraMueble;
        /// <summary>
        /// When this is null, translation is skipped and the designer caption stays.
        /// </summary>
        private KD.SDK.Appli _Appli;

        #endregion

        #region Métodos

        public ucMedidasEncastreCentral()
        {
            InitializeComponent();
        }

        /// <summary>
        /// A width that fails to parse leaves 0, so no entry can pass DatosValidos, because three
        /// positive lengths never sum to 0.
        /// </summary>
        public ucMedidasEncastreCentral(string anchoMueble, KD.SDK.Appli appli = null)
        {
            InitializeComponent();
         
            _AnchoMueble = anchoMueble;
            int.TryParse(_AnchoMueble, out _AnchoMuebleInt);
            _Appli = appli;
        }

        private void ucMedidasEncastreCentral_Load(object sender, EventArgs e)
        {
            //Traducimos
            CargarTraducciones();

            //Carga de valores
            AnidarComponentesEnPbImagen();
            // This must run after CargarTraducciones, because it takes the label's current text as
            // its template; translating afterwards would overwrite the formatted width.
            CargarValores();
            CargarImagenes();
        }

        private void CargarValores()
        {
            tbLongLadoIzquierdo.Text = "0";
            tbLongEncastre.Text = "0";
            tbLongLadoDerecho.Text = "0";
            tbFondoEncastre.Text = "0";

            tbLongLadoIzquierdo.TextAlign = HorizontalAlignment.Right;
            tbLongEncastre.TextAlign = HorizontalAlignment.Right;
            tbLongLadoDerecho.TextAlign = HorizontalAlignment.Right;
            tbFondoEncastre.TextAlign = HorizontalAlignment.Right;
           
            //Cargar valores del ancho del inferior
            if (string.IsNullOrEmpty(_TextoAnchuraMueble))
            {
                // Only the first call captures the template; for example, "Anchura: {0} mm." with
                // width "1200" becomes "Anchura: 1200 mm.".
                _TextoAnchuraMueble = lAnchuraMm.Text;
            }

            lAnchuraMm.Text = string.Format(_TextoAnchuraMueble, _AnchoMueble);
        }

        private void CargarImagenes()
        {
            if (File.Exists(Utils.Config.PathImagesResources + "plantaEncastreCentralNeutro.jpg"))
            {
                pbImagen.Image = Image.FromFile(Utils.Config.PathImagesResources + "plantaEncastreCentralNeutro.jpg");
                // The image holds its file until it is disposed, with the control, whose picture
                // box has already let it go by then.
                var imagen = pbImagen.Image;
                Disposed += (s, e) => imagen.Dispose();
            }
        }

        private void AnidarComponentesEnPbImagen()
        {
            // The picture box is docked at the origin, so reparented controls keep their designer
            // coordinates and draw above the image.
            lAnchuraMm.Parent = pbImagen;
            tbFondoEncastre.Parent = pbImagen;
            tbLongEncastre.Parent = pbImagen;
            tbLongLadoIzquierdo.Parent = pbImagen;
            tbLongLadoDerecho.Parent = pbImagen;
        }

        /// <summary>
        /// The data is valid only when left + insert + right equals the width and all four values,
        /// depth included, are positive. For example, width 1200 with 400, 500, 300 and depth 600
        /// passes. An empty or non-numeric box reads as 0 and fails.
        /// </summary>
        public bool DatosValidos(out string msjError)
        {
            //Validación 1: que los valores de los lados existan
            bool datosValidos = _AnchoMuebleInt == LIZQInt + LENCInt + LDERInt
                && (LIZQInt > 0 && LENCInt > 0 && LDERInt > 0 && PENCInt > 0);
            msjError = "";
            if (!datosValidos)
            {
                msjError = "Los datos del encastre no son correctos.";
            }

            return datosValidos;
        }

        /// <summary>
        /// Parameters map in the order insert, left, right, depth. Setting Text does not raise
        /// Leave, so no recalculation runs and the caller must pass a consistent set.
        /// </summary>
        public void EstablecerDimensiones(string VARLAgu, string VARLIzq, string VARLDer, string VARPagu)
        {
            LENC = VARLAgu;
            LIZQ = VARLIzq;
            LDER = VARLDer;
            PENC = VARPagu;
        }

        private void tbMedidas_Leave(object sender, EventArgs e)
        {
            TextBox tb = (TextBox)sender;
            // The label name comes from the box name, for example tbLongEncastre becomes
            // lLongEncastre. Find searches all children because the boxes now sit inside pbImagen,
            // and a match that is not a Label leaves label null.
            string nombreLabel = tb.Name.Replace("tb", "l");
            Control[] controls = this.Controls.Find(nombreLabel, true);
            Label label = null;
            if (controls != null && controls.Count() > 0)
            {
                try
                {
                    label = (Label)controls[0];
                }
                catch
                {

                }
            }

            // When both other lengths are 0, nothing changes. Results go negative when the typed
            // values exceed the width, and DatosValidos rejects them. The depth box matches no
            // case.
            switch (tb.Name)
            {
                case "tbLongLadoIzquierdo":
                    //Si el encastre y el lado derecho tienen algún valor introducido,
                    //calculamos el lado derecho
                    if (LENCInt != 0 && LDERInt != 0)
                    {
                        // For example, with width 1200 and insert 500, typing 600 on the left sets
                        // the right side to 1200 - 500 - 600 = 100, replacing its earlier value.
                        LDERInt = _AnchoMuebleInt - LENCInt - LIZQInt;
                    }
                    else if (LENCInt == 0 && LDERInt != 0)
                    {
                        LENCInt = _AnchoMuebleInt - LDERInt - LIZQInt;
                    }
                    else if(LDERInt == 0 && LENCInt != 0)
                    {
                        LDERInt = _AnchoMuebleInt - LENCInt - LIZQInt;
                    }
                    break;
                case "tbLongLadoDerecho":
                    // The right box solves for the left side when both others are filled, and
                    // otherwise solves for whichever of insert or left is still 0.
                    if (LENCInt != 0 && LIZQInt != 0)
                    {
                        LIZQInt = _AnchoMuebleInt - LENCInt - LDERInt;
                    }
                    else if (LENCInt == 0 && LIZQInt != 0)
                    {
                        LENCInt = _AnchoMuebleInt - LIZQInt - LDERInt;
                    }
                    else if(LIZQInt == 0 && LENCInt != 0)
                    {
                        LIZQInt = _AnchoMuebleInt - LENCInt - LDERInt;
                    }
                    break;
                case "tbLongEncastre":
                    // The insert box solves for the left side when both sides are filled, and
                    // otherwise fills whichever side is still 0.
                    if (LDERInt != 0 && LIZQInt != 0)
                    {
                        LIZQInt = _AnchoMuebleInt - LENCInt - LDERInt;
                    }
                    else 
                    {
                        if(LDERInt == 0 && LIZQInt != 0)
                        {
                            LDERInt = _AnchoMuebleInt - LENCInt - LIZQInt;
                        }
                        else if(LIZQInt == 0 && LDERInt != 0)
                        {
                            LIZQInt = _AnchoMuebleInt - LENCInt - LDERInt;
                        }
                        
                    }
                    break;
            }

            if (label != null)
            {
                label.Text = tb.Text;
            }
        }

        /// <summary>
        /// The caption is looked up by its constant key and fetched in the application's language;
        /// the width appears only if that text keeps a {0} slot.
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

        public string LIZQ
        {
            get { return tbLongLadoIzquierdo.Text; }
            set { tbLongLadoIzquierdo.Text = value; }
        }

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
        /// Each getter gives 0 for empty, non-numeric or out-of-range text. The setters write the
        /// decimal string, which is how the Leave handler updates sibling boxes.
        /// </summary>
        public int LIZQInt
        {
            get { int result; int.TryParse(tbLongLadoIzquierdo.Text, out result); return result; }
            set { tbLongLadoIzquierdo.Text = value.ToString(); }
        }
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
