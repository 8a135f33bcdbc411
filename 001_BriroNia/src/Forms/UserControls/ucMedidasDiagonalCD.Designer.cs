namespace BriroNia.Forms.UserControls
{
    partial class ucMedidasDiagonalCD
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
            this.tbDiagLI = new System.Windows.Forms.TextBox();
            this.tbDiagLD = new System.Windows.Forms.TextBox();
            this.tbDiagD = new System.Windows.Forms.TextBox();
            this.lAnchuraMm = new System.Windows.Forms.Label();
            this.pbImagen = new System.Windows.Forms.PictureBox();
            this.tbDiagAG = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).BeginInit();
            this.SuspendLayout();
            // 
            // tbDiagLI
            // 
            this.tbDiagLI.Font = new System.Drawing.Font("Open Sans", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tbDiagLI.Location = new System.Drawing.Point(49, 152);
            this.tbDiagLI.Name = "tbDiagLI";
            this.tbDiagLI.Size = new System.Drawing.Size(35, 22);
            this.tbDiagLI.TabIndex = 1;
            this.tbDiagLI.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // tbDiagLD
            // 
            this.tbDiagLD.Font = new System.Drawing.Font("Open Sans", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tbDiagLD.Location = new System.Drawing.Point(310, 152);
            this.tbDiagLD.Name = "tbDiagLD";
            this.tbDiagLD.Size = new System.Drawing.Size(35, 22);
            this.tbDiagLD.TabIndex = 3;
            this.tbDiagLD.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // tbDiagD
            // 
            this.tbDiagD.Font = new System.Drawing.Font("Open Sans", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tbDiagD.Location = new System.Drawing.Point(179, 247);
            this.tbDiagD.Name = "tbDiagD";
            this.tbDiagD.ReadOnly = true;
            this.tbDiagD.Size = new System.Drawing.Size(35, 22);
            this.tbDiagD.TabIndex = 2;
            this.tbDiagD.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // lAnchuraMm
            // 
            this.lAnchuraMm.AutoSize = true;
            this.lAnchuraMm.BackColor = System.Drawing.Color.White;
            this.lAnchuraMm.Location = new System.Drawing.Point(145, 304);
            this.lAnchuraMm.Name = "lAnchuraMm";
            this.lAnchuraMm.Size = new System.Drawing.Size(106, 17);
            this.lAnchuraMm.TabIndex = 7;
            this.lAnchuraMm.Text = "Anchura: {0} mm.";
            // 
            // pbImagen
            // 
            this.pbImagen.BackColor = System.Drawing.Color.White;
            this.pbImagen.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pbImagen.Location = new System.Drawing.Point(0, 0);
            this.pbImagen.Name = "pbImagen";
            this.pbImagen.Size = new System.Drawing.Size(392, 330);
            this.pbImagen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pbImagen.TabIndex = 0;
            this.pbImagen.TabStop = false;
            // 
            // tbDiagAG
            // 
            this.tbDiagAG.Font = new System.Drawing.Font("Open Sans", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tbDiagAG.Location = new System.Drawing.Point(239, 117);
            this.tbDiagAG.Name = "tbDiagAG";
            this.tbDiagAG.ReadOnly = true;
            this.tbDiagAG.Size = new System.Drawing.Size(35, 22);
            this.tbDiagAG.TabIndex = 8;
            this.tbDiagAG.Enter += new System.EventHandler(this.tbDiagAG_Enter);
            this.tbDiagAG.Leave += new System.EventHandler(this.tbMedidas_Leave);
            // 
            // ucMedidasDiagonalCD
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tbDiagAG);
            this.Controls.Add(this.lAnchuraMm);
            this.Controls.Add(this.tbDiagD);
            this.Controls.Add(this.tbDiagLD);
            this.Controls.Add(this.tbDiagLI);
            this.Controls.Add(this.pbImagen);
            this.Font = new System.Drawing.Font("Open Sans", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.Name = "ucMedidasDiagonalCD";
            this.Size = new System.Drawing.Size(392, 330);
            this.Load += new System.EventHandler(this.ucMedidasDiagonalCD_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pbImagen)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.PictureBox pbImagen;
        private System.Windows.Forms.TextBox tbDiagLI;
        private System.Windows.Forms.TextBox tbDiagLD;
        private System.Windows.Forms.TextBox tbDiagD;
        private System.Windows.Forms.Label lAnchuraMm;
        private System.Windows.Forms.TextBox tbDiagAG;
    }
}
