namespace BriroNia.Forms
{
    partial class frmVigaMedidas
    {
        /// <summary>
        /// Variable del diseñador necesaria.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Limpiar los recursos que se estén utilizando.
        /// </summary>
        /// <param name="disposing">true si los recursos administrados se deben desechar; false en caso contrario.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Código generado por el Diseñador de Windows Forms

        /// <summary>
        /// Método necesario para admitir el Diseñador. No se puede modificar
        /// el contenido de este método con el editor de código.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.tToolTipAyuda = new System.Windows.Forms.ToolTip(this.components);
            this.bImprimir = new System.Windows.Forms.Button();
            this.bGuardarCambios = new System.Windows.Forms.Button();
            this.bSalir = new System.Windows.Forms.Button();
            this.pTitulo = new System.Windows.Forms.Panel();
            this.lLinkTraducir = new System.Windows.Forms.LinkLabel();
            this.lTitulo = new System.Windows.Forms.Label();
            this.pBotones = new System.Windows.Forms.Panel();
            this.pAsistente = new System.Windows.Forms.Panel();
            this.pCargadorControlMedidas = new System.Windows.Forms.Panel();
            this.pCargadorControlMedidasImagen = new System.Windows.Forms.Panel();
            this.pCargadorControlMedidasReferencia = new System.Windows.Forms.Panel();
            this.lReferencia = new System.Windows.Forms.Label();
            this.pOpcionesTipoEncastre = new System.Windows.Forms.Panel();
            this.cbPosicionViga = new System.Windows.Forms.ComboBox();
            this.lTipoDeCasco = new System.Windows.Forms.Label();
            this.pTitulo.SuspendLayout();
            this.pBotones.SuspendLayout();
            this.pAsistente.SuspendLayout();
            this.pCargadorControlMedidas.SuspendLayout();
            this.pCargadorControlMedidasReferencia.SuspendLayout();
            this.pOpcionesTipoEncastre.SuspendLayout();
            this.SuspendLayout();
            // 
            // bImprimir
            // 
            this.bImprimir.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.bImprimir.FlatAppearance.BorderColor = System.Drawing.Color.White;
            this.bImprimir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bImprimir.Location = new System.Drawing.Point(300, 7);
            this.bImprimir.Name = "bImprimir";
            this.bImprimir.Size = new System.Drawing.Size(60, 60);
            this.bImprimir.TabIndex = 2;
            this.tToolTipAyuda.SetToolTip(this.bImprimir, "Imprimir croquis (impresora pred.)");
            this.bImprimir.UseVisualStyleBackColor = true;
            this.bImprimir.Click += new System.EventHandler(this.bImprimir_Click);
            // 
            // bGuardarCambios
            // 
            this.bGuardarCambios.FlatAppearance.BorderColor = System.Drawing.Color.White;
            this.bGuardarCambios.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bGuardarCambios.Location = new System.Drawing.Point(3, 8);
            this.bGuardarCambios.Name = "bGuardarCambios";
            this.bGuardarCambios.Size = new System.Drawing.Size(60, 60);
            this.bGuardarCambios.TabIndex = 1;
            this.tToolTipAyuda.SetToolTip(this.bGuardarCambios, "Guardar");
            this.bGuardarCambios.UseVisualStyleBackColor = true;
            this.bGuardarCambios.Click += new System.EventHandler(this.bGuardarCambios_Click);
            // 
            // bSalir
            // 
            this.bSalir.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.bSalir.FlatAppearance.BorderColor = System.Drawing.Color.White;
            this.bSalir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bSalir.Location = new System.Drawing.Point(596, 8);
            this.bSalir.Name = "bSalir";
            this.bSalir.Size = new System.Drawing.Size(60, 60);
            this.bSalir.TabIndex = 0;
            this.tToolTipAyuda.SetToolTip(this.bSalir, "Salir");
            this.bSalir.UseVisualStyleBackColor = true;
            this.bSalir.Click += new System.EventHandler(this.bSalir_Click);
            // 
            // pTitulo
            // 
            this.pTitulo.BackColor = System.Drawing.Color.White;
            this.pTitulo.Controls.Add(this.lLinkTraducir);
            this.pTitulo.Controls.Add(this.lTitulo);
            this.pTitulo.Dock = System.Windows.Forms.DockStyle.Top;
            this.pTitulo.Location = new System.Drawing.Point(0, 0);
            this.pTitulo.Name = "pTitulo";
            this.pTitulo.Size = new System.Drawing.Size(661, 46);
            this.pTitulo.TabIndex = 3;
            // 
            // lLinkTraducir
            // 
            this.lLinkTraducir.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lLinkTraducir.AutoSize = true;
            this.lLinkTraducir.Font = new System.Drawing.Font("Open Sans", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lLinkTraducir.Location = new System.Drawing.Point(588, 20);
            this.lLinkTraducir.Name = "lLinkTraducir";
            this.lLinkTraducir.Size = new System.Drawing.Size(49, 15);
            this.lLinkTraducir.TabIndex = 6;
            this.lLinkTraducir.TabStop = true;
            this.lLinkTraducir.Text = "Traducir";
            this.lLinkTraducir.Click += new System.EventHandler(this.lLinkTraducir_Click);
            // 
            // lTitulo
            // 
            this.lTitulo.AutoSize = true;
            this.lTitulo.Font = new System.Drawing.Font("Open Sans", 17.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lTitulo.ForeColor = System.Drawing.Color.Coral;
            this.lTitulo.Location = new System.Drawing.Point(6, 7);
            this.lTitulo.Name = "lTitulo";
            this.lTitulo.Size = new System.Drawing.Size(333, 32);
            this.lTitulo.TabIndex = 4;
            this.lTitulo.Text = "Colocación de valores de viga";
            // 
            // pBotones
            // 
            this.pBotones.BackColor = System.Drawing.Color.White;
            this.pBotones.Controls.Add(this.bImprimir);
            this.pBotones.Controls.Add(this.bGuardarCambios);
            this.pBotones.Controls.Add(this.bSalir);
            this.pBotones.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pBotones.Location = new System.Drawing.Point(0, 452);
            this.pBotones.Name = "pBotones";
            this.pBotones.Size = new System.Drawing.Size(661, 75);
            this.pBotones.TabIndex = 4;
            // 
            // pAsistente
            // 
            this.pAsistente.BackColor = System.Drawing.Color.White;
            this.pAsistente.Controls.Add(this.pCargadorControlMedidas);
            this.pAsistente.Controls.Add(this.pOpcionesTipoEncastre);
            this.pAsistente.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pAsistente.Location = new System.Drawing.Point(0, 46);
            this.pAsistente.Name = "pAsistente";
            this.pAsistente.Size = new System.Drawing.Size(661, 406);
            this.pAsistente.TabIndex = 5;
            // 
            // pCargadorControlMedidas
            // 
            this.pCargadorControlMedidas.Controls.Add(this.pCargadorControlMedidasImagen);
            this.pCargadorControlMedidas.Controls.Add(this.pCargadorControlMedidasReferencia);
            this.pCargadorControlMedidas.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pCargadorControlMedidas.Location = new System.Drawing.Point(0, 46);
            this.pCargadorControlMedidas.Name = "pCargadorControlMedidas";
            this.pCargadorControlMedidas.Size = new System.Drawing.Size(661, 360);
            this.pCargadorControlMedidas.TabIndex = 1;
            // 
            // pCargadorControlMedidasImagen
            // 
            this.pCargadorControlMedidasImagen.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pCargadorControlMedidasImagen.Location = new System.Drawing.Point(0, 22);
            this.pCargadorControlMedidasImagen.Name = "pCargadorControlMedidasImagen";
            this.pCargadorControlMedidasImagen.Size = new System.Drawing.Size(661, 338);
            this.pCargadorControlMedidasImagen.TabIndex = 1;
            // 
            // pCargadorControlMedidasReferencia
            // 
            this.pCargadorControlMedidasReferencia.Controls.Add(this.lReferencia);
            this.pCargadorControlMedidasReferencia.Dock = System.Windows.Forms.DockStyle.Top;
            this.pCargadorControlMedidasReferencia.Location = new System.Drawing.Point(0, 0);
            this.pCargadorControlMedidasReferencia.Name = "pCargadorControlMedidasReferencia";
            this.pCargadorControlMedidasReferencia.Size = new System.Drawing.Size(661, 22);
            this.pCargadorControlMedidasReferencia.TabIndex = 0;
            // 
            // lReferencia
            // 
            this.lReferencia.BackColor = System.Drawing.Color.Transparent;
            this.lReferencia.Location = new System.Drawing.Point(0, 2);
            this.lReferencia.Name = "lReferencia";
            this.lReferencia.Size = new System.Drawing.Size(661, 20);
            this.lReferencia.TabIndex = 0;
            this.lReferencia.Text = "Referencia: {0}.";
            this.lReferencia.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // pOpcionesTipoEncastre
            // 
            this.pOpcionesTipoEncastre.Controls.Add(this.cbPosicionViga);
            this.pOpcionesTipoEncastre.Controls.Add(this.lTipoDeCasco);
            this.pOpcionesTipoEncastre.Dock = System.Windows.Forms.DockStyle.Top;
            this.pOpcionesTipoEncastre.Location = new System.Drawing.Point(0, 0);
            this.pOpcionesTipoEncastre.Name = "pOpcionesTipoEncastre";
            this.pOpcionesTipoEncastre.Size = new System.Drawing.Size(661, 46);
            this.pOpcionesTipoEncastre.TabIndex = 0;
            // 
            // cbPosicionViga
            // 
            this.cbPosicionViga.FormattingEnabled = true;
            this.cbPosicionViga.Location = new System.Drawing.Point(119, 10);
            this.cbPosicionViga.Name = "cbPosicionViga";
            this.cbPosicionViga.Size = new System.Drawing.Size(139, 26);
            this.cbPosicionViga.TabIndex = 6;
            this.cbPosicionViga.SelectedIndexChanged += new System.EventHandler(this.cbTipoDeCasco_SelectedIndexChanged);
            // 
            // lTipoDeCasco
            // 
            this.lTipoDeCasco.AutoSize = true;
            this.lTipoDeCasco.Location = new System.Drawing.Point(16, 13);
            this.lTipoDeCasco.Name = "lTipoDeCasco";
            this.lTipoDeCasco.Size = new System.Drawing.Size(88, 18);
            this.lTipoDeCasco.TabIndex = 4;
            this.lTipoDeCasco.Text = "Elige posición";
            // 
            // frmVigaMedidas
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 18F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(661, 527);
            this.Controls.Add(this.pAsistente);
            this.Controls.Add(this.pBotones);
            this.Controls.Add(this.pTitulo);
            this.Font = new System.Drawing.Font("Open Sans", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.Name = "frmVigaMedidas";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Viga";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmVigaMedidas_FormClosing);
            this.Load += new System.EventHandler(this.frmVigaMedidas_Load);
            this.pTitulo.ResumeLayout(false);
            this.pTitulo.PerformLayout();
            this.pBotones.ResumeLayout(false);
            this.pAsistente.ResumeLayout(false);
            this.pCargadorControlMedidas.ResumeLayout(false);
            this.pCargadorControlMedidasReferencia.ResumeLayout(false);
            this.pOpcionesTipoEncastre.ResumeLayout(false);
            this.pOpcionesTipoEncastre.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.ToolTip tToolTipAyuda;
        private System.Windows.Forms.Panel pTitulo;
        private System.Windows.Forms.Label lTitulo;
        private System.Windows.Forms.Panel pBotones;
        private System.Windows.Forms.Button bGuardarCambios;
        private System.Windows.Forms.Button bSalir;
        private System.Windows.Forms.Panel pAsistente;
        private System.Windows.Forms.Panel pCargadorControlMedidas;
        private System.Windows.Forms.Panel pOpcionesTipoEncastre;
        private System.Windows.Forms.Button bImprimir;
        private System.Windows.Forms.Panel pCargadorControlMedidasReferencia;
        private System.Windows.Forms.Label lReferencia;
        private System.Windows.Forms.Panel pCargadorControlMedidasImagen;
        private System.Windows.Forms.LinkLabel lLinkTraducir;
        private System.Windows.Forms.ComboBox cbPosicionViga;
        private System.Windows.Forms.Label lTipoDeCasco;
    }
}
