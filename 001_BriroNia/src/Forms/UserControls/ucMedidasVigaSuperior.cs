/*
 * Collects P and L in text boxes over a picture, derives DT as the cabinet height minus L, and
 * checks the values against the cabinet height and depth given to the constructor. On Load it
 * translates the caption, moves the controls onto the picture, resets both boxes to 0, fills the
 * caption with the depth and, if an image file exists, swaps that image in. Callers set values
 * with EstablecerDimensiones, read DT, P and L back, and call DatosValidos before using them.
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
    public partial class ucMedidasVigaSuperior : UserControl
    {
        /// <summary>
        /// DT is computed on each read, so with height 720 and L 150 it is 570. The setter stores
        /// into _DT, which the getter does not read.
        /// </summary>
        public int DT
        {
            get { int Resultado = _AltoMuebleInt - L; return Resultado; }
            set { _DT = value; }
        }

        private int _DT;

        /// <summary>
        /// P and L parse their boxes on every read, so empty or non-numeric text gives 0, which
        /// fails the P &gt; 0 and L &gt; 0 checks.
        /// </summary>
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
        /// These are parsed in the constructor, and a string that is not a whole number leaves 0. A
        /// depth of 0 means no P can be both above 0 and below it.
        /// </summary>
        private int _AltoMuebleInt;
        private int _FondoMuebleInt;

        private string _TextoFondoMueble;

        private KD.SDK.Appli _Appli;

        public ucMedidasVigaSuperior()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Keeps the raw strings for the caption and their parsed values for DT and validation.
        /// </summary>
        public ucMedidasVigaSuperior(string fondoMueble, string altoMueble, KD.SDK.Appli appli = null)
        {
            InitializeComponent();

            this._FondoMueble = fondoMueble;
            this._AltoMueble = altoMueble;

            int.TryParse(_FondoMueble, out _FondoMuebleInt);
            int.TryParse(_AltoMueble, out _AltoMuebleInt);

            this._Appli = appli;
        }

        private void ucMedidasVigaSuperior_Load(object sender, EventArgs e)
        {
            // Translation must come before CargarValores, which takes the label text as its format
            // template. CargarValores also overwrites P and L set before Load with 0.
            CargarTraducciones();
            AnidarComponentesEnPbImagen();
            CargarValores();
            CargarImagenes();
        }

        private void CargarValores()
        {
            tbVigaAncho.Text = "0";
            tbVigaFondo.Text = "0";

            tbVigaAncho.TextAlign = HorizontalAlignment.Right;
            tbVigaFondo.TextAlign = HorizontalAlignment.Right;

            if (string.IsNullOrEmpty(_TextoFondoMueble))
            {
                _TextoFondoMueble = lProfundidadMm.Text;
            }
            // For a depth of "560", the template "Profundidad: {0} mm." becomes "Profundidad: 560
            // mm.".
            lProfundidadMm.Text = string.Format(_TextoFondoMueble, this._FondoMueble);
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
            // Making these controls children of the picture box keeps them drawn above the docked
            // image, and it is why tbMedidas_Leave searches nested controls.
            this.lProfundidadMm.Parent = this.pbImagen;
            this.tbVigaAncho.Parent = this.pbImagen;
            this.tbVigaFondo.Parent = this.pbImagen;
        }

        public bool DatosValidos(out string msjError)
        {
            // Because DT is height minus L, DT + L equals the height and that part holds. The
            // result turns on L > 0 and 0 < P < depth, so a depth of 560 accepts P 559 and rejects
            // 560.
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
        /// dt is not stored. DT follows from L, so passing l sets both.
        /// </summary>
        public void EstablecerDimensiones(int dt, int p, int l)
        {
            this.P = p;
            this.L = l;
        }

        private void tbMedidas_Leave(object sender, EventArgs e)
        {
            TextBox Tb = (TextBox)sender;
            // Builds a label name by swapping "tb" for "l", and Find searches nested children
            // because the controls sit inside the picture box.
            string NombreLbl = Tb.Name.Replace("tb", "l");

            Control[] Controles = this.Controls.Find(NombreLbl, true);

            Label LblCaption = null;
            if (Controles != null && Controles.Count() > 0)
            {
                try
                {
                    // If the first match is not a Label, the cast throws, the error is swallowed
                    // and no caption is copied.
                    LblCaption = (Label)Controles[0];
                }
                catch { }
            }
            switch (Tb.Name)
            {
                // Only a box named tbDiagAG reaches this case. If L changed since Enter, P and L
                // go to 0, and DT, being derived, then reads as the full height.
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
            // Translates whenever Plugin.Traduce exists, with no dependence on appli.
            if (Plugin.Traduce != null)
            {
                this.lProfundidadMm.Text = Plugin.Traduce.TraduceText("Profundidad: {0} mm.");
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
