/*
 * Collects two whole-number measurements, P and L, in text boxes over a picture, plus a DT value
 * held only in memory, and checks them against the cabinet dimensions given to the constructor. On
 * Load it translates the caption through the translation table, moves the controls onto the
 * picture, resets the boxes to 0, formats the caption with the first constructor value and, if an
 * image file exists, swaps that image in. Callers set values with EstablecerDimensiones, read DT,
 * P and L back, and call DatosValidos before using them.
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
    public partial class ucMedidasVigaInferior : UserControl
    {
        /// <summary>
        /// DT has no text box. It keeps whatever was last set, 0 until then, and unlike P and L it
        /// is not reset on Load.
        /// </summary>
        public int DT
        {
            get { return _DT; }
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
        /// These are parsed in the constructor. A first argument that is not a whole number leaves
        /// 0, and then no P can be both above 0 and below it.
        /// </summary>
        private int _FondoMuebleInt;
        private int _AltoMuebleInt;

        /// <summary>
        /// Holds the caption template, taken from the label on the first CargarValores run, so
        /// later runs format the template rather than text that already holds a number.
        /// </summary>
        private string _TextoFondoMueble;

        private KD.SDK.Appli _Appli;

        public ucMedidasVigaInferior()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The first argument is stored as _FondoMueble. It is the bound P must stay below and the
        /// number shown in the caption. appli only decides whether translation runs.
        /// </summary>
        public ucMedidasVigaInferior(string anchoMueble, string altoMueble, KD.SDK.Appli appli = null)
        {
            InitializeComponent();

            this._FondoMueble = anchoMueble;
            this._AltoMueble = altoMueble;

            int.TryParse(_FondoMueble, out _FondoMuebleInt);
            int.TryParse(_AltoMueble, out _AltoMuebleInt);

            this._Appli = appli;
        }

        private void ucMedidasVigaInferior_Load(object sender, EventArgs e)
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
            tbVigaFondo.Text = "0";
            tbVigaAncho.Text = "0";
            this.tbVigaFondo.Text = "0";

            tbVigaFondo.TextAlign = HorizontalAlignment.Right;
            tbVigaAncho.TextAlign = HorizontalAlignment.Right;
            tbVigaFondo.TextAlign = HorizontalAlignment.Right;

            if (string.IsNullOrEmpty(_TextoFondoMueble))
            {
                _TextoFondoMueble = lAnchuraMm.Text;
            }
            // For a first argument of "560", the template "Profundidad: {0} mm." becomes
            // "Profundidad: 560 mm.".
            lAnchuraMm.Text = string.Format(_TextoFondoMueble, _FondoMueble);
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
            this.lAnchuraMm.Parent = this.pbImagen;
            this.tbVigaAncho.Parent = this.pbImagen;
            this.tbVigaFondo.Parent = this.pbImagen;
        }

        /// <summary>
        /// The dialog gives the lower beam a DT of 0, so the height check becomes L &lt;= height.
        /// For height 720, L 720 passes and 721 fails. P must also stay below the depth, and P
        /// and L must be at least 1.
        /// </summary>
        public bool DatosValidos(out string msjError)
        {
            // msjError is empty on success and holds the translated message on failure, so callers
            // can show it directly.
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
        /// ri fills DT, rd fills P and l fills L. DT is the only one kept outside the text boxes,
        /// so it alone survives the reset on Load.
        /// </summary>
        public void EstablecerDimensiones(int ri, int rd, int l)
        {
            this.DT = ri;
            this.P = rd;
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
                // Only a box named tbDiagAG reaches this case. If L differs from the value noted
                // on Enter, DT, P and L are all reset to 0.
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
                // Looks up the caption in the base values by the constant key and fetches its text
                // in the language that appli reports. CargarValores then formats whatever text
                // this leaves.
                this.lAnchuraMm.Text = tr.RecuperaTexto(tr.ValoresBase[Constantes.CTRL_LANCHURAMM_INT], this._Appli.GetLanguage());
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
