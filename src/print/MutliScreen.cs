/*
 * The customer display on a second screen, through one shared instance created on first use.
 * ShowOnSecondaryScreen opens a borderless window filling the second screen (the first when there
 * is only one) on a UI thread of its own, started once, and shows the page address;
 * RefreshSecondaryScreen either moves the window to a new address (type "false", the navigation
 * result) or shows the data sent (any other type, e.g. "result"); CloseSecondaryScreen closes the
 * window.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace print
{
    /// <summary>
    /// 客显(第二块屏幕)
    /// </summary>
    public class MutliScreen
    {
        private static MutliScreen instance;

        public static MutliScreen Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new MutliScreen();
                }
                return instance;
            }
        }

        private MutliScreen() { }

        private Form screenForm;
        private Label lblUrl;
        private Label lblMessage;
        //界面线程上的控件，用于把调用转到界面线程
        private Control uiInvoker;

        /// <summary>
        /// 启动界面线程(只启动一次，一直运行消息循环)
        /// </summary>
        private Control UiInvoker()
        {
            if (uiInvoker == null)
            {
                ManualResetEvent ready = new ManualResetEvent(false);
                Thread thread = new Thread(() =>
                {
                    Control invoker = new Control();
                    IntPtr handle = invoker.Handle;
                    uiInvoker = invoker;
                    ready.Set();
                    Application.Run();
                });
                thread.IsBackground = true;
                thread.SetApartmentState(ApartmentState.STA);
                thread.Start();
                ready.WaitOne();
            }
            return uiInvoker;
        }

        /// <summary>
        /// 在第二块屏幕显示
        /// </summary>
        /// <param name="url">页面地址</param>
        public void ShowOnSecondaryScreen(string url)
        {
            if (screenForm != null && !screenForm.IsDisposed)
            {
                RefreshSecondaryScreen("false", url);
                return;
            }
            UiInvoker().Invoke((MethodInvoker)delegate
            {
                Screen[] screens = Screen.AllScreens;
                Screen screen = screens.Length > 1 ? screens[1] : screens[0];
                Form form = new Form();
                form.FormBorderStyle = FormBorderStyle.None;
                form.StartPosition = FormStartPosition.Manual;
                form.Bounds = screen.Bounds;
                form.BackColor = Color.White;
                form.Text = url;
                lblUrl = new Label { Dock = DockStyle.Top, Height = 40, Font = new Font(FontFamily.GenericSansSerif, 14), Text = url };
                lblMessage = new Label { Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericSansSerif, 24, FontStyle.Bold), TextAlign = ContentAlignment.MiddleCenter };
                form.Controls.Add(lblMessage);
                form.Controls.Add(lblUrl);
                screenForm = form;
                form.Show();
            });
        }

        /// <summary>
        /// 刷新第二块屏幕显示
        /// </summary>
        /// <param name="type">导航结果false/数据result</param>
        /// <param name="message">地址或数据</param>
        public void RefreshSecondaryScreen(string type, string message)
        {
            Form form = screenForm;
            if (form == null || form.IsDisposed)
            {
                return;
            }
            form.Invoke((MethodInvoker)delegate
            {
                if (type == "false")
                {
                    form.Text = message;
                    lblUrl.Text = message;
                    lblMessage.Text = "";
                }
                else
                {
                    lblMessage.Text = message;
                }
            });
        }

        /// <summary>
        /// 关闭第二块屏幕
        /// </summary>
        public void CloseSecondaryScreen()
        {
            Form form = screenForm;
            screenForm = null;
            if (form == null || form.IsDisposed)
            {
                return;
            }
            form.Invoke((MethodInvoker)delegate { form.Close(); });
        }
    }
}
