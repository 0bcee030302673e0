/*
 * A modal dialog whose print button passes both checkbox states to the calling form through
 * IOpcionesImpresion and sets DialogResult to OK or Cancel from its answer; the exit button
 * cancels.
 */
using System;
using System.Windows.Forms;

namespace Print
{
    public partial class FormOpcionesImpresion : Form
    {
        private Form formPrev;

        public FormOpcionesImpresion(Form _prev)
        {
            InitializeComponent();
            formPrev = _prev;
        }

        private void pctExit_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        private void pctPrint_Click(object sender, EventArgs e)
        {
            try
            {
                // The calling form must implement IOpcionesImpresion, or the cast yields null and
                // this call throws.
                if ((formPrev as IOpcionesImpresion).SetOpcionesImpresion(cbPrecio_anterior.Checked, cbPrecioActualisAnterior.Checked))
                    DialogResult = System.Windows.Forms.DialogResult.OK;
                else
                    DialogResult = System.Windows.Forms.DialogResult.Cancel;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
