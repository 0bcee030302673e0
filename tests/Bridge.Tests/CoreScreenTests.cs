/*
 * The tests drive the customer-facing window of print.Print, its machine-information calls and the
 * Print.FormOpcionesImpresion dialog, then inspect the resulting forms and replies. The window is
 * found among the open forms and read on its own UI thread. It is refreshed with text or a new
 * address and finally closed the way the host calls the bridge. The dialog is checked against a
 * test form that records the two options it receives.
 */
using System;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace Bridge.Tests
{
    /// <summary>Secondary screen, machine information and the print options dialog (under Xvfb).</summary>
    [Collection("Core devices")]
    public class CoreScreenTests
    {
        private static Form ScreenForm()
        {
            // The only borderless open form is taken to be the secondary screen window. The result
            // is null when no such form is open.
            return Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.FormBorderStyle == FormBorderStyle.None);
        }

        private static string Texts(Form form)
        {
            // The form is created on another thread, so its title and control texts are read
            // through Invoke on that thread. They are joined as "title|text|text…".
            return (string)form.Invoke((Func<string>)(() => form.Text + "|" + string.Join("|", form.Controls.Cast<Control>().Select(c => c.Text))));
        }

        [Fact]
        public void SecondaryScreen_ShowsRefreshesAndCloses()
        {
            print.Print bridge = new print.Print();

            Assert.Equal(true, bridge.ShowOnSecondaryScreen("http://127.0.0.1/screen").Result);
            Form form = ScreenForm();
            Assert.NotNull(form);
            Assert.StartsWith("http://127.0.0.1/screen|", Texts(form));

            // With "result", the second value appears as the text of one of the window's controls.
            Assert.Equal(true, bridge.RefreshSecondaryScreen(new object[] { "result", "合计 9.90" }).Result);
            Assert.Contains("|合计 9.90", Texts(form));
            // With "false", the second value is a new address, and it becomes the window title.
            Assert.Equal(true, bridge.RefreshSecondaryScreen(new object[] { "false", "http://127.0.0.1/next" }).Result);
            Assert.StartsWith("http://127.0.0.1/next|", Texts(form));

            // One argument, as the host hands every method (null: the script passed none).
            object closed = ((System.Threading.Tasks.Task<object>)typeof(print.Print).GetMethod("CloseSecondaryScreen").Invoke(bridge, new object[] { null })).Result;
            Assert.Equal(true, closed);
            // Closing happens on the window's thread, so the test waits up to 5 seconds for the
            // form to be disposed.
            for (int i = 0; i < 50 && !form.IsDisposed; i++) Thread.Sleep(100);
            Assert.True(form.IsDisposed);
        }

        [Fact]
        public void Info_ListsPrintersGivesTheIpAndTakesTheHostsArrayOfPrinters()
        {
            print.Print bridge = new print.Print();

            // The test expects a CUPS queue named PDF in the list of local printers.
            Assert.Contains("PDF", (System.Collections.Generic.List<string>)bridge.getLocalPrinter("").Result);
            IPAddress ip = IPAddress.Parse((string)bridge.getLocalIP("").Result);
            Assert.Equal(System.Net.Sockets.AddressFamily.InterNetwork, ip.AddressFamily);
            // Given an array of printer names, as the host passes it, the call replies null.
            Assert.Null(bridge.getPrinter(new object[] { "PDF", "TSC", "Scanner" }).Result);
        }

        private class OptionsHost : Form, Print.IOpcionesImpresion
        {
            /// <summary>
            /// The fields stay null until the dialog calls back, which lets the test tell "not
            /// called" apart from false.
            /// </summary>
            public bool? PrecioAnterior, PrecioActual;

            public bool SetOpcionesImpresion(bool _precio_anterior, bool _precio_anterior_is_precio_actual)
            {
                PrecioAnterior = _precio_anterior;
                PrecioActual = _precio_anterior_is_precio_actual;
                return true;
            }
        }

        [Fact]
        public void FormOpcionesImpresion_PrintHandsBothCheckboxesToTheCallingForm()
        {
            using (OptionsHost host = new OptionsHost())
            using (Print.FormOpcionesImpresion dialog = new Print.FormOpcionesImpresion(host))
            {
                ((CheckBox)dialog.Controls.Find("cbPrecio_anterior", true).Single()).Checked = true;
                ((CheckBox)dialog.Controls.Find("cbPrecioActualisAnterior", true).Single()).Checked = false;
                // The picture box serves as the dialog's print button.
                PictureBox print = (PictureBox)dialog.Controls.Find("pctPrint", true).Single();
                Assert.NotNull(print.Image);

                // PictureBox has no public way to raise Click, so the test invokes the protected
                // OnClick through reflection. This runs the dialog's print handler.
                typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(print, new object[] { EventArgs.Empty });

                Assert.True(host.PrecioAnterior);
                Assert.False(host.PrecioActual);
                Assert.Equal(DialogResult.OK, dialog.DialogResult);
            }
        }
    }
}
