namespace BriroNia.Forms.UserControls
{
    partial class ucMedidasEncastreCentralRincon
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.tbLongLadoDerecho = new System.Windows.Forms.TextBox();
            this.tbLongEncastre = new System.Windows.Forms.TextBox();
            this.tbFondoEncastre = new System.Windows.Forms.TextBox();
            this.lAnchuraMm = new System.Windows.Forms.Label();
            this.pbImagen = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).BeginInit();
            this.SuspendLayout();
            // 
            // tbLongLadoDerecho
            // 
            this.tbLongLadoDerecho.Location = new System.Drawing.Point(205, 9);
            this.tbLongLadoDerecho.Name = "tbLongLadoDerecho";
            this.tbLongLadoDerecho.Size = new System.Drawing.Size(61, 24);
            this.tbLongLadoDerecho.TabIndex = 2;
            this.tbLongLadoDerecho.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // tbLongEncastre
            // 
            this.tbLongEncastre.Location = new System.Drawing.Point(82, 80);
            this.tbLongEncastre.Name = "tbLongEncastre";
            this.tbLongEncastre.Size = new System.Drawing.Size(61, 24);
            this.tbLongEncastre.TabIndex = 3;
            this.tbLongEncastre.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // tbFondoEncastre
            // 
            this.tbFondoEncastre.Location = new System.Drawing.Point(185, 96);
            this.tbFondoEncastre.Name = "tbFondoEncastre";
            this.tbFondoEncastre.Size = new System.Drawing.Size(61, 24);
            this.tbFondoEncastre.TabIndex = 4;
            this.tbFondoEncastre.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // lAnchuraMm
            // 
            this.lAnchuraMm.AutoSize = true;
            this.lAnchuraMm.BackColor = System.Drawing.Color.White;
            this.lAnchuraMm.Location = new System.Drawing.Point(149, 316);
            this.lAnchuraMm.Name = "lAnchuraMm";
            this.lAnchuraMm.Size = new System.Drawing.Size(106, 17);
            this.lAnchuraMm.TabIndex = 9;
            this.lAnchuraMm.Text = "Anchura: {0} mm.";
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
            // ucMedidasEncastreCentralRincon
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lAnchuraMm);
            this.Controls.Add(this.tbFondoEncastre);
            this.Controls.Add(this.tbLongEncastre);
            this.Controls.Add(this.tbLongLadoDerecho);
            this.Controls.Add(this.pbImagen);
            this.Font = new System.Drawing.Font("Open Sans", 9F);
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.Name = "ucMedidasEncastreCentralRincon";
            this.Size = new System.Drawing.Size(392, 360);
            this.Load += new System.EventHandler(this.ucMedidasEncastreCentralRincon_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.PictureBox pbImagen;
        private System.Windows.Forms.TextBox tbLongLadoDerecho;
        private System.Windows.Forms.TextBox tbLongEncastre;
        private System.Windows.Forms.TextBox tbFondoEncastre;
        private System.Windows.Forms.Label lAnchuraMm;
    }
}
