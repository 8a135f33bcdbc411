using BriroNia.Classes;
using BriroNia.Utils;
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace BriroNia.Forms.UserControls
{
    public partial class ucMedidasDiagonalCI : UserControl
    {
        /// <summary>
        /// Width text as received; shown in the width label and copied into tbDiagD on load.
        /// </summary>
        private string _AnchoMueble;
        /// <summary>
        /// Width parsed from _AnchoMueble. It stays 0 when that text is not a whole number, and
        /// every chamfer angle calculation uses it.
        /// </summary>
        private int _AnchoMuebleInt;
        private string _TextoAnchuraMueble;
        private KD.SDK.Appli _Appli;
        /// <summary>
        /// Angle held when tbDiagAG got focus, so Leave can tell whether it was edited.
        /// </summary>
        private double _AG_Current;

        /// <summary>
        /// Medida de la diagonal del lado izquierdo hasta la sima.
        /// </summary>
        public int CI
        {
            get
            {
                int res;
                // Empty or non-numeric text reads as 0, so 0 means both "not entered" and
                // "unreadable".
                Int32.TryParse(tbDiagLI.Text, out res);
                return res;
            }
            set
            {
                tbDiagLI.Text = value.ToString();
                // The previous angle is kept so that a calculation giving zero or less does not
                // replace a positive angle.
                double actualAG = AG;
                // Uses the current CD, so setting CI before CD computes with the old right side.
                AG = MathHelper.CalcularAGChaflan(value, this.CD, _AnchoMuebleInt);
                if (AG <= 0 && actualAG > 0)
                {
                    AG = actualAG;
                }
            }
        }

        /// <summary>
        /// Medida de la diagonal del lado derecho hasta la sima.
        /// </summary>
        public int CD
        {
            get
            {
                int res;
                Int32.TryParse(tbDiagLD.Text, out res);
                return res;
            }
            set
            {
                tbDiagLD.Text = value.ToString();
                double actualAG = AG;
                AG = MathHelper.CalcularAGChaflan(CI, value, _AnchoMuebleInt);
                if (AG <= 0 && actualAG > 0)
                {
                    AG = actualAG;
                }
            }
        }

        /// <summary>
        /// Medida de la diagonal entre los dos puntos.
        /// </summary>
        public int D { get; set; }

        /// <summary>
        /// Medida del vertice de la diagonal.
        /// </summary>
        public double AG
        {
            get
            {
                double res;
                Double.TryParse(tbDiagAG.Text, out res);
                return res;
            }
            set
            {
                tbDiagAG.Text = value.ToString();
            }
        }

        public ucMedidasDiagonalCI()
        {
            InitializeComponent();
        }

        public ucMedidasDiagonalCI(string anchoMueble, KD.SDK.Appli appli = null)
        {
            InitializeComponent();

            _AnchoMueble = anchoMueble;
            Int32.TryParse(_AnchoMueble, out _AnchoMuebleInt);
            _Appli = appli;
        }

        private void ucMedidasDiagonalCI_Load(object sender, EventArgs e)
        {
            // Translations must run before CargarValores, which captures the label text as the
            // format template.
            CargarTraducciones();
            AnidarComponentesEnPbImagen();
            CargarValores();
            CargarImagenes();
        }

        private void CargarValores()
        {
            // Every box is reset to 0 on load, replacing anything set before.
            tbDiagLI.Text = "0";
            tbDiagLD.Text = "0";
            tbDiagD.Text = "0";
            tbDiagAG.Text = "0";
            tbDiagLI.TextAlign = HorizontalAlignment.Right;
            tbDiagLD.TextAlign = HorizontalAlignment.Right;
            tbDiagD.TextAlign = HorizontalAlignment.Right;
            tbDiagAG.TextAlign = HorizontalAlignment.Right;

            // Only the first template is kept, so later loads format from it and not from text
            // that already holds the width. "Anchura: {0} mm." with "600" gives "Anchura: 600
            // mm.".
            if (String.IsNullOrEmpty(_TextoAnchuraMueble))
            {
                _TextoAnchuraMueble = lAnchuraMm.Text;
            }
            lAnchuraMm.Text = String.Format(_TextoAnchuraMueble, _AnchoMueble);
            tbDiagD.Text = _AnchoMueble;
        }

        /// <summary>
        /// Cargamos el fondo para mostrar en el control.
        /// </summary>
        private void CargarImagenes()
        {
            if (File.Exists(Config.PathImagesResources + "diagonalCI.png"))
            {
                pbImagen.Image = Image.FromFile(Config.PathImagesResources + "diagonalCI.png");
                // The image holds its file until it is disposed, with the control, whose picture
                // box has already let it go by then.
                var imagen = pbImagen.Image;
                Disposed += (s, e) => imagen.Dispose();
            }
        }

        private void AnidarComponentesEnPbImagen()
        {
            // Once reparented onto the picture box, these controls draw over the background image.
            lAnchuraMm.Parent = pbImagen;
            tbDiagD.Parent = pbImagen;
            tbDiagLD.Parent = pbImagen;
            tbDiagLI.Parent = pbImagen;
        }

        /// <summary>
        /// Realiza la validación de los datos para que tengan el formato correcto.
        /// </summary>
        /// <returns>TRUE si los datos son correctos, FALSE en caso contrario.</returns>
        public bool DatosValidos(out int msjError)
        {
            // Both sides must be positive and the left strictly shorter. 300/600 passes; 600/600
            // and 0/600 fail. msjError stays -1 when valid.
            bool validos = (this.CI > 0 && this.CD > 0 && this.CI < this.CD);
            msjError = -1;
            if (!validos)
            {
                msjError = Constantes.MSJ_DATOSDIAGONAL_INT;
            }

            return validos;
        }

        /// <summary>
        /// Permite el rellenar los datos del control.
        /// </summary>
        /// <param name="ri">Lado izquierdo.</param>
        /// <param name="rd">Lado derecho.</param>
        /// <param name="d">Diagonal.</param>
        public void EstablecerDimensiones(int ri, int rd, int d, double ag)
        {
            this.CI = ri;
            this.CD = rd;
            this.D = d;
            // The given angle replaces the ones the setters just computed. It is replaced in turn
            // when all three measures are positive.
            this.AG = ag;
            if (ri > 0 && rd > 0 && d > 0)
            {
                AG = MathHelper.CalcularAG(ri, rd, d);
            }
        }

        /// <summary>
        /// Evento que se lanza cuando cualquier control salda del foco.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tbMedidas_Leave(object sender, EventArgs e)
        {
            TextBox tb = (TextBox)sender;
            // The label name is the box name with "tb" swapped for "l", e.g. tbDiagLI becomes
            // lDiagLI. Find searches nested controls, which matters because the boxes sit inside
            // pbImagen.
            string controlLabel = tb.Name.Replace("tb", "l");
            Control[] oLabelArray = this.Controls.Find(controlLabel, true);
            Label oLabel = null;
            if (oLabelArray != null && oLabelArray.Count() > 0)
            {
                try
                {
                    // A match that is not a Label leaves oLabel null, and the label update is
                    // skipped.
                    oLabel = (Label)oLabelArray[0];
                }
                catch
                {
                    // Controlamos casos inesperados.
                }
            }

            switch (tb.Name)
            {
                case "tbDiagLI":
                case "tbDiagLD":
                case "tbDiagD":
                    if (this.CI > 0 && this.CD > 0)
                    {
                        AG = MathHelper.CalcularAGChaflan(this.CI, this.CD, _AnchoMuebleInt);
                    }
                    break;
                case "tbDiagAG":
                    // A hand-edited angle no longer matches the sides, so the sides are cleared.
                    // Each setter keeps the angle if its own recalculation gives zero or less.
                    if (_AG_Current != AG)
                    {
                        this.CI = 0;
                        this.CD = 0;
                        this.D = 0;
                    }
                    break;
            }

            if (oLabel != null)
            {
                oLabel.Text = tb.Text;
            }
        }

        /// <summary>
        /// Carga las traducciones del componente.
        /// </summary>
        private void CargarTraducciones()
        {
            // Without an application, the designer text stays as the template.
            if (_Appli != null)
            {
                Translations translator = new Translations("ESP", null, Config.PathTranslation);
                lAnchuraMm.Text = translator.RecuperaTexto(translator.ValoresBase[Constantes.CTRL_LANCHURAMM_INT], _Appli.GetLanguage());
            }
        }

        private void tbDiagAG_Enter(object sender, EventArgs e)
        {
            _AG_Current = AG;
        }
    }
}
