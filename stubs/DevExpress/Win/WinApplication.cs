// Stand-in for the vendor application framework's Windows side (DevExpress.ExpressApp.Win): the
// Windows application, its logon window built from the logon parameters type, and its main window.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.ExpressApp.SystemModule;

namespace DevExpress.ExpressApp.Win
{
    public interface ISplash
    {
        void Start();
        void Stop();
        void SetDisplayText(string displayText);
        bool IsStarted { get; }
    }

    public partial class WinApplication : XafApplication
    {
        public ISplash SplashScreen { get; set; }

        /// <summary>The program's model file beside it (Model.xafml): the administrator's settings for every user, under each user's own.</summary>
        internal override string ModelFile { get { return System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Model.xafml"); } }

        /// <summary>
        /// Shows the logon window until a logon succeeds or the user cancels, then the main window
        /// until it is closed.
        /// </summary>
        public virtual void Start()
        {
            Setup();
            // The splash is opened after Setup and closed at once, so it stays up through none of
            // the loading; in XAF it is shown while the application loads and is closed as the
            // first window appears.
            SplashScreen?.Start();
            SplashScreen?.Stop();
            if (!errorsShown) { errorsShown = true; Application.ThreadException += (s, e) => WinActions.ShowError(e.Exception); }
            do
            {
                logOffRequested = false;
                if (!IsLoggedOn && Security?.Authentication != null && !ShowLogonWindow()) return;
                ShowMainWindow();
            } while (logOffRequested);
        }

        /// <summary>Shows the logon window; true when the user logged on.</summary>
        protected virtual bool ShowLogonWindow()
        {
            Type parametersType = Security.Authentication.LogonParametersType ?? typeof(Security.AuthenticationStandardLogonParameters);
            object parameters = Activator.CreateInstance(parametersType);
            Security.Authentication.LogonParameters = parameters;
            ReadLastLogonParameters(parameters);

            var dialog = new DialogController();
            var controllers = new List<Controller> { dialog };
            controllers.AddRange(CreateLogonWindowControllers());
            using (var form = new LogonForm(parameters, ApplicationName))
            {
                bool loggedOn = false;
                dialog.AcceptAction.Execute += (s, e) =>
                {
                    form.ApplyEditors();
                    try
                    {
                        loggedOn = Logon(parameters);
                        if (loggedOn) { form.DialogResult = DialogResult.OK; form.Close(); }
                        else if (form.Visible) form.Close();
                    }
                    catch (Exception ex)
                    {
                        if (form.Visible) MessageBox.Show(form, ex.Message, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        else throw;
                    }
                };
                dialog.CancelAction.Execute += (s, e) => form.Close();
                form.AcceptButton.Click += (s, e) => dialog.AcceptAction.DoExecute();
                form.CancelButtonControl.Click += (s, e) => dialog.CancelAction.DoExecute();
                form.RefreshEditors();
                using (new Window(this, TemplateContext.LogonWindow, false, controllers.ToArray()) { Template = form })
                {
                    if (loggedOn) return true;
                    Application.Run(form);
                }
                return loggedOn;
            }
        }

        /// <summary>Shows the main window (navigation and views) until it is closed, then logs off.</summary>
        protected virtual void ShowMainWindow()
        {
            Window window = new WinWindow(this, TemplateContext.ApplicationWindow, true, CreateControllers(typeof(Controller)).ToArray());
            MainWindow = window;
            using (var form = new MainForm(this, window))
            {
                // the user's model changes are kept as the window closes; the next logon builds the model anew
                form.FormClosed += (s, e) => { SaveModelChanges(); LogOff(); DropModel(); };
                Application.Run(form);
            }
            window.Dispose();
        }

        /// <summary>
        /// A user whose ChangePasswordOnFirstLogon is set types a new password twice before the main
        /// window opens; it is stored and the flag cleared. Cancelling abandons the logon.
        /// </summary>
        internal override void ChangePasswordOnFirstLogon(IObjectSpace objectSpace)
        {
            var user = Security.User as DevExpress.Persistent.Base.Security.IAuthenticationStandardUser;
            if (user == null || !user.ChangePasswordOnFirstLogon) return;
            var parameters = new ChangePasswordParameters();
            using (var form = new LogonForm(parameters, ApplicationName) { Text = "Change Password - " + ApplicationName })
            {
                form.AcceptButton.Click += (s, e) => { form.ApplyEditors(); form.DialogResult = DialogResult.OK; };
                form.CancelButtonControl.DialogResult = DialogResult.Cancel;
                while (true)
                {
                    if (form.ShowDialog() != DialogResult.OK) { Security.Logoff(); throw new Security.AuthenticationException(user.UserName, "The logon of '" + user.UserName + "' was cancelled: a new password is needed."); }
                    if (parameters.NewPassword == parameters.ConfirmPassword) break;
                    MessageBox.Show("The passwords do not match.", ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            user.SetPassword(parameters.NewPassword);
            user.ChangePasswordOnFirstLogon = false;
            objectSpace.CommitChanges();
        }
    }

    /// <summary>The new password, typed twice, of a user who changes it at the first logon.</summary>
    internal class ChangePasswordParameters
    {
        public string NewPassword { get; set; }
        public string ConfirmPassword { get; set; }
    }

    /// <summary>A form with an editor for each writable property of the logon parameters.</summary>
    internal class LogonForm : Form
    {
        private readonly object parameters;
        private readonly Dictionary<System.Reflection.PropertyInfo, Control> editors = new Dictionary<System.Reflection.PropertyInfo, Control>();

        public LogonForm(object parameters, string caption)
        {
            this.parameters = parameters;
            Text = "Log On - " + caption;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = MinimizeBox = false;
            var props = parameters.GetType().GetProperties().Where(p => p.CanWrite && p.GetSetMethod() != null)
                .OrderBy(p => p.DeclaringType == parameters.GetType() ? 1 : 0).ToList();
            int y = 12;
            foreach (var p in props)
            {
                Control editor;
                if (p.PropertyType.IsEnum)
                {
                    var combo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
                    combo.Items.AddRange(Enum.GetNames(p.PropertyType));
                    editor = combo;
                }
                else editor = new TextBox { UseSystemPasswordChar = p.Name.EndsWith("Password") };
                editor.Name = p.Name;
                editor.SetBounds(120, y, 240, 22);
                editors[p] = editor;
                Controls.Add(new Label { Text = p.Name + ":", Location = new Point(12, y + 3), AutoSize = true });
                Controls.Add(editor);
                y += 30;
            }
            var ok = new Button { Text = "Log On", Name = "LogOn", Location = new Point(200, y + 8) };
            var cancel = new Button { Text = "Cancel", Name = "Cancel", Location = new Point(285, y + 8) };
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButtonControl = cancel;
            ClientSize = new Size(375, y + 45);
        }

        public new Button AcceptButton { get { return (Button)base.AcceptButton; } set { base.AcceptButton = value; } }
        public Button CancelButtonControl { get; }

        public void RefreshEditors()
        {
            foreach (var kv in editors)
            {
                object v = kv.Key.GetValue(parameters, null);
                if (kv.Value is ComboBox c) c.SelectedItem = v?.ToString(); else kv.Value.Text = v?.ToString() ?? "";
            }
        }

        public void ApplyEditors()
        {
            if (!IsHandleCreated) return;
            foreach (var kv in editors)
            {
                string text = kv.Value is ComboBox c ? c.SelectedItem as string : kv.Value.Text;
                if (kv.Key.PropertyType.IsEnum) { if (text != null) kv.Key.SetValue(parameters, Enum.Parse(kv.Key.PropertyType, text), null); }
                else kv.Key.SetValue(parameters, Convert.ChangeType(text, kv.Key.PropertyType), null);
            }
        }
    }
}

namespace DevExpress.ExpressApp.Win.Utils
{
    /// <summary>A small window shown while the application starts.</summary>
    public class DXSplashScreen : ISplash
    {
        private Form form;
        public bool IsStarted { get { return form != null; } }
        public void Start()
        {
            form = new Form { FormBorderStyle = FormBorderStyle.None, StartPosition = FormStartPosition.CenterScreen, Size = new Size(300, 80) };
            form.Controls.Add(new Label { Text = "Loading...", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter });
            form.Show();
            Application.DoEvents();
        }
        public void Stop() { form?.Close(); form = null; }
        public void SetDisplayText(string displayText) { if (form != null) form.Controls[0].Text = displayText; }
    }
}
