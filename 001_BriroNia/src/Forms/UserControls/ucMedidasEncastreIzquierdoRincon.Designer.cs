namespace BriroNia.Forms.UserControls
{
    partial class ucMedidasEncastreIzquierdoRincon
    {
        /// <summary> 
        /// Variable del diseñador necesaria.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Limpiar los recursos que se estén utilizando.
        /// </summary>
        /// <param name="disposing">true si los recursos administrados se deben eliminar; false en caso contrario, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Código generado por el Diseñador de componentes

        /// <summary> 
        /// Método necesario para admitir el Diseñador. No se puede modificar
        /// el contenido de este método con el editor de código.
        /// </summary>
        private void InitializeComponent()
        {
            this.pbImagen = new System.Windows.Forms.PictureBox();
            this.tbFondoEncastre = new System.Windows.Forms.TextBox();
            this.tbLongLadoDerecho = new System.Windows.Forms.TextBox();
            this.tbLongEncastre = new System.Windows.Forms.TextBox();
            this.tbLongLadoIzquierdo = new System.Windows.Forms.TextBox();
            this.lAnchuraMm = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).BeginInit();
            this.SuspendLayout();
            // 
            // pbImagen
            // 
            this.pbImagen.BackColor = System.Drawing.Color.White;
            this.pbImagen.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pbImagen.Location = new System.Drawing.Point(0, 0);
            this.pbImagen.Name = "pbImagen";
            this.pbImagen.Size = new System.Drawing.Size(392, 360);
            this.pbImagen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pbImagen.TabIndex = 0;
            this.pbImagen.TabStop = false;
            // 
            // tbFondoEncastre
            // 
            this.tbFondoEncastre.Location = new System.Drawing.Point(255, 95);
            this.tbFondoEncastre.Name = "tbFondoEncastre";
            this.tbFondoEncastre.Size = new System.Drawing.Size(61, 24);
            this.tbFondoEncastre.TabIndex = 10;
            this.tbFondoEncastre.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // tbLongLadoDerecho
            // 
            this.tbLongLadoDerecho.Location = new System.Drawing.Point(238, 10);
            this.tbLongLadoDerecho.Name = "tbLongLadoDerecho";
            this.tbLongLadoDerecho.Size = new System.Drawing.Size(61, 24);
            this.tbLongLadoDerecho.TabIndex = 9;
            this.tbLongLadoDerecho.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // tbLongEncastre
            // 
            this.tbLongEncastre.Location = new System.Drawing.Point(154, 10);
            this.tbLongEncastre.Name = "tbLongEncastre";
            this.tbLongEncastre.Size = new System.Drawing.Size(61, 24);
            this.tbLongEncastre.TabIndex = 8;
            this.tbLongEncastre.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // tbLongLadoIzquierdo
            // 
            this.tbLongLadoIzquierdo.Location = new System.Drawing.Point(82, 10);
            this.tbLongLadoIzquierdo.Name = "tbLongLadoIzquierdo";
            this.tbLongLadoIzquierdo.Size = new System.Drawing.Size(61, 24);
            this.tbLongLadoIzquierdo.TabIndex = 7;
            this.tbLongLadoIzquierdo.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // lAnchuraMm
            // 
            this.lAnchuraMm.AutoSize = true;
            this.lAnchuraMm.BackColor = System.Drawing.Color.White;
            this.lAnchuraMm.Location = new System.Drawing.Point(143, 316);
            this.lAnchuraMm.Name = "lAnchuraMm";
            this.lAnchuraMm.Size = new System.Drawing.Size(106, 17);
            this.lAnchuraMm.TabIndex = 13;
            this.lAnchuraMm.Text = "Anchura: {0} mm.";
            // 
            // ucMedidasEncastreIzquierdoRincon
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lAnchuraMm);
            this.Controls.Add(this.tbFondoEncastre);
            this.Controls.Add(this.tbLongLadoDerecho);
            this.Controls.Add(this.tbLongEncastre);
            this.Controls.Add(this.tbLongLadoIzquierdo);
            this.Controls.Add(this.pbImagen);
            this.Font = new System.Drawing.Font("Open Sans", 9F);
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.Name = "ucMedidasEncastreIzquierdoRincon";
            this.Size = new System.Drawing.Size(392, 360);
            this.Load += new System.EventHandler(this.ucMedidasEncastreIzquierdoRincon_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.PictureBox pbImagen;
        private System.Windows.Forms.TextBox tbFondoEncastre;
        private System.Windows.Forms.TextBox tbLongLadoDerecho;
        private System.Windows.Forms.TextBox tbLongEncastre;
        private System.Windows.Forms.TextBox tbLongLadoIzquierdo;
        private System.Windows.Forms.Label lAnchuraMm;
    }
}
