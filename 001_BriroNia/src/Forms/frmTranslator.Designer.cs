namespace BriroNia.Forms
{
    partial class frmTranslator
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.dgvTraducir = new System.Windows.Forms.DataGridView();
            this.lInstrucciones = new System.Windows.Forms.Label();
            this.bOk = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dgvTraducir)).BeginInit();
            this.SuspendLayout();
            // 
            // dgvTraducir
            // 
            this.dgvTraducir.AllowUserToAddRows = false;
            this.dgvTraducir.AllowUserToDeleteRows = false;
            this.dgvTraducir.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvTraducir.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvTraducir.Location = new System.Drawing.Point(12, 61);
            this.dgvTraducir.Name = "dgvTraducir";
            this.dgvTraducir.Size = new System.Drawing.Size(653, 248);
            this.dgvTraducir.TabIndex = 0;
            // 
            // lInstrucciones
            // 
            this.lInstrucciones.AutoSize = true;
            this.lInstrucciones.Location = new System.Drawing.Point(12, 25);
            this.lInstrucciones.Name = "lInstrucciones";
            this.lInstrucciones.Size = new System.Drawing.Size(187, 13);
            this.lInstrucciones.TabIndex = 1;
            this.lInstrucciones.Text = "Introduce los textos para la traducción";
            // 
            // bOk
            // 
            this.bOk.Location = new System.Drawing.Point(289, 330);
            this.bOk.Name = "bOk";
            this.bOk.Size = new System.Drawing.Size(75, 57);
            this.bOk.TabIndex = 7;
            this.bOk.Text = "OK";
            this.bOk.UseVisualStyleBackColor = true;
            this.bOk.Click += new System.EventHandler(this.bOk_Click);
            // 
            // frmTranslator
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(677, 399);
            this.Controls.Add(this.bOk);
            this.Controls.Add(this.lInstrucciones);
            this.Controls.Add(this.dgvTraducir);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmTranslator";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Traducir la aplicación";
            this.Load += new System.EventHandler(this.frmTranslator_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgvTraducir)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.DataGridView dgvTraducir;
        private System.Windows.Forms.Label lInstrucciones;
        private System.Windows.Forms.Button bOk;
    }
}
