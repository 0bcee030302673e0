namespace Print
{
    partial class FormOpcionesImpresion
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormOpcionesImpresion));
            this.pctExit = new System.Windows.Forms.PictureBox();
            this.pctPrint = new System.Windows.Forms.PictureBox();
            this.cbPrecioActualisAnterior = new System.Windows.Forms.CheckBox();
            this.cbPrecio_anterior = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.pctExit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctPrint)).BeginInit();
            this.SuspendLayout();
            // 
            // pctExit
            // 
            this.pctExit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.pctExit.Image = ((System.Drawing.Image)(resources.GetObject("pctExit.Image")));
            this.pctExit.Location = new System.Drawing.Point(16, 127);
            this.pctExit.Name = "pctExit";
            this.pctExit.Size = new System.Drawing.Size(60, 60);
            this.pctExit.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctExit.TabIndex = 53;
            this.pctExit.TabStop = false;
            this.pctExit.Click += new System.EventHandler(this.pctExit_Click);
            // 
            // pctPrint
            // 
            this.pctPrint.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.pctPrint.Image = ((System.Drawing.Image)(resources.GetObject("pctPrint.Image")));
            this.pctPrint.Location = new System.Drawing.Point(371, 127);
            this.pctPrint.Name = "pctPrint";
            this.pctPrint.Size = new System.Drawing.Size(60, 60);
            this.pctPrint.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctPrint.TabIndex = 54;
            this.pctPrint.TabStop = false;
            this.pctPrint.Click += new System.EventHandler(this.pctPrint_Click);
            // 
            // cbPrecioActualisAnterior
            // 
            this.cbPrecioActualisAnterior.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbPrecioActualisAnterior.Location = new System.Drawing.Point(21, 25);
            this.cbPrecioActualisAnterior.Name = "cbPrecioActualisAnterior";
            this.cbPrecioActualisAnterior.Size = new System.Drawing.Size(410, 28);
            this.cbPrecioActualisAnterior.TabIndex = 81;
            this.cbPrecioActualisAnterior.Text = "Imprimir precio anterior como precio actual";
            this.cbPrecioActualisAnterior.UseVisualStyleBackColor = true;
            // 
            // cbPrecio_anterior
            // 
            this.cbPrecio_anterior.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbPrecio_anterior.Location = new System.Drawing.Point(21, 70);
            this.cbPrecio_anterior.Name = "cbPrecio_anterior";
            this.cbPrecio_anterior.Size = new System.Drawing.Size(410, 28);
            this.cbPrecio_anterior.TabIndex = 80;
            this.cbPrecio_anterior.Text = "Imprimir precio anterior";
            this.cbPrecio_anterior.UseVisualStyleBackColor = true;
            // 
            // FormOpcionesImpresion
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.AliceBlue;
            this.ClientSize = new System.Drawing.Size(443, 199);
            this.Controls.Add(this.cbPrecioActualisAnterior);
            this.Controls.Add(this.cbPrecio_anterior);
            this.Controls.Add(this.pctPrint);
            this.Controls.Add(this.pctExit);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormOpcionesImpresion";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Opciones de impresión etiquetas";
            ((System.ComponentModel.ISupportInitialize)(this.pctExit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctPrint)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.PictureBox pctExit;
        private System.Windows.Forms.PictureBox pctPrint;
        private System.Windows.Forms.CheckBox cbPrecioActualisAnterior;
        private System.Windows.Forms.CheckBox cbPrecio_anterior;
    }
}
