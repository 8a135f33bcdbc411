/*
 * Collects three whole-number measurements, DT, P and L, in text boxes laid over a picture, and
 * checks them against the cabinet height and depth given to the constructor. On Load it translates
 * the caption, moves the controls onto the picture, resets the boxes to 0, fills the caption with
 * the depth and, if an image file exists, swaps that image in. Callers set values through
 * EstablecerDimensiones or the properties, read them back through DT, P and L, and call
 * DatosValidos before using them.
 */
using BriroNia.Classes;
using BriroNia.Utils;
using KD.SDK.Constants;
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace BriroNia.Forms.UserControls
{
    public partial class ucMedidasVigaCentral : UserControl
    {
        /// <summary>
        /// DT, P and L each parse their box on every read, so empty or non-numeric text such as
        /// "12a" gives 0. The setters write the plain decimal string.
        /// </summary>
        public int DT
        {
            get { int A; int.TryParse(tbVigaDistanciaSuperior.Text, out A); return A; }
            set { tbVigaDistanciaSuperior.Text = value.ToString(); }
        }

        public int P
        {
            get { int A; int.TryParse(tbVigaFondo.Text, out A); return A; }
            set { tbVigaFondo.Text = value.ToString(); }
        }

        public int L
        {
            get { int A; int.TryParse(tbVigaAncho.Text, out A); return A; }
            set { tbVigaAncho.Text = value.ToString(); }
        }

        private string _AltoMueble;
        private string _FondoMueble;

        /// <summary>
        /// These are parsed once in the constructor, and a string that is null or not a whole
        /// number leaves 0. A depth of 0 makes DatosValidos always fail, since P must be both above
        /// 0 and below it.
        /// </summary>
        private int _FondoMuebleInt;
        private int _AltoMuebleInt;

        /// <summary>
        /// Holds the caption template, taken from the label the first time CargarValores runs, so
        /// any later run formats the template and not text that already holds a number.
        /// </summary>
        private string _TextoFondoMueble;

        private KD.SDK.Appli _Appli;

        public ucMedidasVigaCentral()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Keeps the raw strings for the caption and their parsed values for validation. appli only
        /// decides whether CargarTraducciones translates.
        /// </summary>
        public ucMedidasVigaCentral(string fondoMueble, string altoMueble, KD.SDK.Appli appli = null)
        {
            InitializeComponent();

            this._FondoMueble = fondoMueble;
            this._AltoMueble = altoMueble;

            int.TryParse(_FondoMueble, out _FondoMuebleInt);
            int.TryParse(_AltoMueble, out _AltoMuebleInt);

            this._Appli = appli;
        }

        private void ucMedidasVigaCentral_Load(object sender, EventArgs e)
        {
            // Translation must come before CargarValores, which takes the label text as its format
            // template. CargarValores also replaces any values set before Load with 0.
            CargarTraducciones();
            AnidarComponentesEnPbImagen();
            CargarValores();
            CargarImagenes();
        }

        private void CargarValores()
        {
            tbVigaDistanciaSuperior.Text = "0";
            tbVigaAncho.Text = "0";
            tbVigaFondo.Text = "0";

            tbVigaDistanciaSuperior.TextAlign = HorizontalAlignment.Right;
            tbVigaAncho.TextAlign = HorizontalAlignment.Right;
            tbVigaFondo.TextAlign = HorizontalAlignment.Right;

            if (string.IsNullOrEmpty(_TextoFondoMueble))
            {
                _TextoFondoMueble = lAnchuraMm.Text;
            }
            // For a depth of "560", the template "Profundidad: {0} mm." becomes "Profundidad: 560
            // mm.".
            lAnchuraMm.Text = string.Format(_TextoFondoMueble, this._FondoMueble);
        }

        private void CargarImagenes()
        {
            // When the file is absent, the designer's built-in picture stays. Otherwise the
            // built-in picture is disposed before it is replaced.
            if (System.IO.File.Exists(Config.PathImagesResources + @"vigaEnAnchura.png"))
            {
                this.pbImagen.Image.Dispose();
                this.pbImagen.Image = System.Drawing.Image.FromFile(Config.PathImagesResources + @"vigaEnAnchura.png");
                // The image holds its file until it is disposed, with the control, whose picture
                // box has already let it go by then.
                var imagen = pbImagen.Image;
                Disposed += (s, e) => imagen.Dispose();
            }
        }

        private void AnidarComponentesEnPbImagen()
        {
            // Making these controls children of the picture box keeps them drawn on top of the
            // docked image, and it is why tbMedidas_Leave searches nested controls.
            this.lAnchuraMm.Parent = this.pbImagen;
            this.tbVigaAncho.Parent = this.pbImagen;
            this.tbVigaDistanciaSuperior.Parent = this.pbImagen;
        }

        public bool DatosValidos(out string msjError)
        {
            // Valid only when DT + L fits within the height and P runs from 1 to one less than the
            // depth. With height 720, DT 200 and L 500 pass (700), L 530 fails (730), and P equal
            // to the depth fails.
            bool Resultado = true;

            //Comprobamos que las índices sean menores que el alto y la profundidad:
            Resultado = (this.DT + this.L <= _AltoMuebleInt)
                && (this.P < _FondoMuebleInt) && (L > 0) && (P > 0);

            msjError = "";

            if (!Resultado)
            {
                msjError = Plugin.Traduce.TraduceText("Los valores introducidos superan la altura o la profundidad del mueble.");
            }


            return Resultado;
        }

        /// <summary>
        /// ls fills DT, p fills P and l fills L, all as text, so they last only until the next edit
        /// or the next Load.
        /// </summary>
        public void EstablecerDimensiones(int ls, int p, int l)
        {
            this.DT = ls;
            this.P = p;
            this.L = l;
        }

        private void tbMedidas_Leave(object sender, EventArgs e)
        {
            TextBox Tb = (TextBox)sender;
            // Builds a label name by swapping "tb" for "l", so tbVigaAncho becomes lVigaAncho.
            // Find searches nested children because the controls sit inside the picture box.
            string NombreLbl = Tb.Name.Replace("tb", "l");

            Control[] Controles = this.Controls.Find(NombreLbl, true);

            Label LblCaption = null;
            if (Controles != null && Controles.Count() > 0)
            {
                // If the first match is not a Label, the cast throws, the error is swallowed and
                // no caption is copied.
                try
                {
                    LblCaption = (Label)Controles[0];
                }
                catch { }
            }
            switch (Tb.Name)
            {
                // Only a box named tbDiagAG reaches this case. If L differs from the value noted
                // on Enter, all three measurements are reset to 0.
                case "tbDiagAG":
                    if (_AG_Current != this.L)
                    {
                        this.DT = 0;
                        this.P = 0;
                        this.L = 0;
                    }
                    break;
            }

            if (LblCaption != null)
            {
                LblCaption.Text = Tb.Text;
            } 
        }

        private void CargarTraducciones()
        {
            if (_Appli != null)
            {
                Translations tr = new Translations("ESP", null, Config.PathTranslation);

                // The translated template replaces the designer text, and CargarValores then
                // captures and formats it.
                this.lAnchuraMm.Text = Plugin.Traduce.TraduceText("Profundidad: {0} mm.");
            }
        }

        double _AG_Current = 0;
        /// <summary>
        /// Wired to the depth box's Enter event, it notes L so the Leave handler can tell whether L
        /// changed.
        /// </summary>
        private void tbDiagAG_Enter(object sender, EventArgs e)
        {
            _AG_Current = this.L;
        }
    }
}
