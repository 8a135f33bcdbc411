namespace BriroNia.Forms.UserControls
{
    partial class ucMedidasEncastreIzquierdo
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
            this.tbLongLado = new System.Windows.Forms.TextBox();
            this.tbLongEncastre = new System.Windows.Forms.TextBox();
            this.tbFondoEncastre = new System.Windows.Forms.TextBox();
            this.lAnchuraMm = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).BeginInit();
            this.SuspendLayout();
            // 
            // pbImagen
            // 
            this.pbImagen.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pbImagen.Location = new System.Drawing.Point(0, 0);
            this.pbImagen.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.pbImagen.Name = "pbImagen";
            this.pbImagen.Size = new System.Drawing.Size(392, 330);
            this.pbImagen.TabIndex = 0;
            this.pbImagen.TabStop = false;
            // 
            // tbLongLado
            // 
            this.tbLongLado.Location = new System.Drawing.Point(209, 26);
            this.tbLongLado.Name = "tbLongLado";
            this.tbLongLado.Size = new System.Drawing.Size(61, 24);
            this.tbLongLado.TabIndex = 1;
            this.tbLongLado.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // tbLongEncastre
            // 
            this.tbLongEncastre.Location = new System.Drawing.Point(70, 111);
            this.tbLongEncastre.Name = "tbLongEncastre";
            this.tbLongEncastre.Size = new System.Drawing.Size(61, 24);
            this.tbLongEncastre.TabIndex = 2;
            this.tbLongEncastre.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // tbFondoEncastre
            // 
            this.tbFondoEncastre.Location = new System.Drawing.Point(182, 117);
            this.tbFondoEncastre.Name = "tbFondoEncastre";
            this.tbFondoEncastre.Size = new System.Drawing.Size(61, 24);
            this.tbFondoEncastre.TabIndex = 3;
            this.tbFondoEncastre.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // lAnchuraMm
            // 
            this.lAnchuraMm.AutoSize = true;
            this.lAnchuraMm.BackColor = System.Drawing.Color.White;
            this.lAnchuraMm.Location = new System.Drawing.Point(143, 275);
            this.lAnchuraMm.Name = "lAnchuraMm";
            this.lAnchuraMm.Size = new System.Drawing.Size(106, 17);
            this.lAnchuraMm.TabIndex = 9;
            this.lAnchuraMm.Text = "Anchura: {0} mm.";
            // 
            // ucMedidasEncastreIzquierdo
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lAnchuraMm);
            this.Controls.Add(this.tbFondoEncastre);
            this.Controls.Add(this.tbLongEncastre);
            this.Controls.Add(this.tbLongLado);
            this.Controls.Add(this.pbImagen);
            this.Font = new System.Drawing.Font("Open Sans", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.Name = "ucMedidasEncastreIzquierdo";
            this.Size = new System.Drawing.Size(392, 330);
            this.Load += new System.EventHandler(this.ucMedidasEncastreIzquierdo_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.PictureBox pbImagen;
        private System.Windows.Forms.TextBox tbLongLado;
        private System.Windows.Forms.TextBox tbLongEncastre;
        private System.Windows.Forms.TextBox tbFondoEncastre;
        private System.Windows.Forms.Label lAnchuraMm;
    }
}
