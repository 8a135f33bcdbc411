namespace BriroNia.Forms.UserControls
{
    partial class ucMedidasVigaInferior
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

        private void InitializeComponent()
        {
            this.lAnchuraMm = new System.Windows.Forms.Label();
            this.tbVigaFondo = new System.Windows.Forms.TextBox();
            this.pbImagen = new System.Windows.Forms.PictureBox();
            this.tbVigaAncho = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).BeginInit();
            this.SuspendLayout();
            // 
            // lAnchuraMm
            // 
            this.lAnchuraMm.AutoSize = true;
            this.lAnchuraMm.BackColor = System.Drawing.Color.White;
            this.lAnchuraMm.Location = new System.Drawing.Point(120, 304);
            this.lAnchuraMm.Name = "lAnchuraMm";
            this.lAnchuraMm.Size = new System.Drawing.Size(127, 17);
            this.lAnchuraMm.TabIndex = 7;
            this.lAnchuraMm.Text = "Profundidad: {0} mm.";
            // 
            // tbVigaFondo
            // 
            this.tbVigaFondo.Font = new System.Drawing.Font("Open Sans", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tbVigaFondo.Location = new System.Drawing.Point(216, 135);
            this.tbVigaFondo.Name = "tbVigaFondo";
            this.tbVigaFondo.Size = new System.Drawing.Size(35, 22);
            this.tbVigaFondo.TabIndex = 8;
            this.tbVigaFondo.Enter += new System.EventHandler(this.tbDiagAG_Enter);
            this.tbVigaFondo.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // pbImagen
            // 
            this.pbImagen.BackColor = System.Drawing.Color.White;
            this.pbImagen.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pbImagen.Image = global::BriroNia.Properties.Resources.vigaEnAnchura;
            this.pbImagen.Location = new System.Drawing.Point(0, 0);
            this.pbImagen.Name = "pbImagen";
            this.pbImagen.Size = new System.Drawing.Size(392, 330);
            this.pbImagen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pbImagen.TabIndex = 0;
            this.pbImagen.TabStop = false;
            // 
            // tbVigaAncho
            // 
            this.tbVigaAncho.Font = new System.Drawing.Font("Open Sans", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tbVigaAncho.Location = new System.Drawing.Point(328, 198);
            this.tbVigaAncho.Name = "tbVigaAncho";
            this.tbVigaAncho.Size = new System.Drawing.Size(35, 22);
            this.tbVigaAncho.TabIndex = 3;
            this.tbVigaAncho.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // ucMedidasVigaInferior
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tbVigaFondo);
            this.Controls.Add(this.lAnchuraMm);
            this.Controls.Add(this.tbVigaAncho);
            this.Controls.Add(this.pbImagen);
            this.Font = new System.Drawing.Font("Open Sans", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.Name = "ucMedidasVigaInferior";
            this.Size = new System.Drawing.Size(392, 330);
            this.Load += new System.EventHandler(this.ucMedidasVigaInferior_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.PictureBox pbImagen;
        private System.Windows.Forms.Label lAnchuraMm;
        private System.Windows.Forms.TextBox tbVigaFondo;
        private System.Windows.Forms.TextBox tbVigaAncho;
    }
}
