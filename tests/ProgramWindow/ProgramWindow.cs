using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.ZenlaFen;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.Tests
{
    /// <summary>
    /// The program's main window, started once per test run as <c>MDIParent.Main</c> starts it up to the
    /// registration check (which refuses here), then shown and run on its own UI thread. Jobs run on that thread
    /// through <see cref="Run"/>: click tools with <c>InvokeToolClickEvent</c>, feed points through the tool's own
    /// input with <see cref="Point"/>, read the model through <c>CyApp.ActiveDocument</c>.
    /// </summary>
    public static class ProgramWindow
    {
        static readonly object gate = new object();
        static MDIParent window;
        static Exception startFailure;

        /// <summary>The program's folder (bin/): the test assemblies run from bin/tests/&lt;Name&gt;/.</summary>
        public static string ProgramFolder
        {
            get { return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(ProgramWindow).Assembly.Location), "..", "..")); }
        }

        /// <summary>Runs a job on the window's thread and rethrows what it throws; a job that does not end in
        /// five minutes fails.</summary>
        public static void Run(Action<MDIParent> job)
        {
            Run(job, 5);
        }

        /// <summary>Runs a job that may take up to the given minutes.</summary>
        public static void Run(Action<MDIParent> job, int minutes)
        {
            MDIParent main = Window;
            Exception failure = null;
            IAsyncResult done = main.BeginInvoke((MethodInvoker)delegate
            {
                try { job(main); }
                catch (Exception e) { failure = e; }
                // What the job left to the finalizer is freed while this thread waits (see .ci/run's MONO_GC_PARAMS)
                GC.Collect();
                GC.WaitForPendingFinalizers();
            });
            if (!done.AsyncWaitHandle.WaitOne(minutes * 60000))
                throw new TimeoutException("the job did not end in the window");
            if (failure != null)
                ExceptionDispatchInfo.Capture(failure).Throw();
        }

        /// <summary>The shown window; the first call starts the program behind the registration check.</summary>
        public static MDIParent Window
        {
            get
            {
                lock (gate)
                {
                    if (window == null && startFailure == null)
                    {
                        ManualResetEvent ready = new ManualResetEvent(false);
                        Thread ui = new Thread(() =>
                        {
                            try { window = Start(); }
                            catch (Exception e) { startFailure = e; }
                            // What the start left to the finalizer (its forms' Graphics) is freed while this thread
                            // waits, not beside the first job's paints (see Run)
                            GC.Collect();
                            GC.WaitForPendingFinalizers();
                            ready.Set();
                            if (window != null)
                                System.Windows.Forms.Application.Run(window);
                        });
                        ui.SetApartmentState(ApartmentState.STA);
                        ui.IsBackground = true;
                        ui.Start();
                        // Mono does not end a thread that waits in the message loop: the loop is ended when the
                        // runner unloads the test domain or the process exits.
                        EventHandler end = (sender, args) => Stop(ui);
                        AppDomain.CurrentDomain.DomainUnload += end;
                        AppDomain.CurrentDomain.ProcessExit += end;
                        if (!ready.WaitOne(300000))
                            startFailure = new TimeoutException("the main window did not come up");
                    }
                    if (startFailure != null)
                        throw new Exception("the main window failed to start", startFailure);
                    return window;
                }
            }
        }

        static void Stop(Thread ui)
        {
            MDIParent main = window;
            if (main != null && !main.IsDisposed && ui.IsAlive)
            {
                // What was left to the finalizer is freed while the window's thread waits, before it closes its forms (see Run)
                main.BeginInvoke((MethodInvoker)delegate { GC.Collect(); GC.WaitForPendingFinalizers(); }).AsyncWaitHandle.WaitOne(10000);
                main.BeginInvoke((MethodInvoker)System.Windows.Forms.Application.ExitThread);
                ui.Join(10000);
            }
        }

        static MDIParent Start()
        {
            // The start as MDIParent.Main runs it before it builds the window: its error handler takes the
            // exceptions raised on the UI thread (it logs them and reanimates the views).
            Type errorHandler = typeof(MDIParent).Assembly.GetType("ErrorHandling.ErrorHandler", true);
            System.Windows.Forms.Application.ThreadException += (ThreadExceptionEventHandler)Delegate.CreateDelegate(
                typeof(ThreadExceptionEventHandler), Activator.CreateInstance(errorHandler, true), "OnThreadException");
            Torvolio.PrilaZo.GlobalConfig.Initialize();
            Torvolio.PrilaZo.VersionResources.Initialize();
            Torvolio.PrilaZo.IO.IOManager.Initialize();
            Torvolio.PrilaZo.GlobalConfig.ReadExeConfigFile();
            CyApp.Initialize();
            Torvolio.PrilaZo.Update.UpdateManager.Initialize();
            SplashScreen.ShowSplashScreen();
            // The runner's folder is not the program's: the plug-ins of the program's folder are collected, and the
            // libraries they name are found there, as the program finds them beside its exe.
            string programFolder = ProgramFolder;
            AppDomain.CurrentDomain.AssemblyResolve += (sender, args) =>
            {
                string file = Path.Combine(programFolder, new System.Reflection.AssemblyName(args.Name).Name + ".dll");
                return File.Exists(file) ? System.Reflection.Assembly.LoadFrom(file) : null;
            };
            CyApp.PlugInHost.CollectPlugIns(Path.Combine(programFolder, "PlugIns"));
            CyApp.RegisterCoreBaseObjectTypes();
            CyApp.RegisterCoreBaseProperties();
            Torvolio.CyVisu.Public.SceneManager.StartupInitialize();
            CyApp.OnAppInitialized();

            System.Windows.Forms.Application.EnableVisualStyles();
            System.Windows.Forms.Application.DoEvents();
            MDIParent main = new MDIParent();
            main.StartPosition = FormStartPosition.CenterScreen;
            // The first show reports plug-ins that failed to load and expired trials in modal boxes: OK them; the
            // start wizard is closed (its cancel button).
            Answering(form => form.Controls.Cast<Control>().Concat(AllControls(form)).OfType<Button>()
                .FirstOrDefault(b => b.Text.Replace("&", "") == "OK") ?? form.CancelButton as Button, main.Show);
            System.Windows.Forms.Application.DoEvents();
            return main;
        }

        /// <summary>Runs an action while a user answers every modal form that comes up (message boxes,
        /// dialogs) by clicking its button with the given text; returns the texts of the forms answered.</summary>
        public static List<string> Answering(string button, Action action)
        {
            return Answering(form => form.Controls.Cast<Control>().Concat(AllControls(form)).OfType<Button>()
                .FirstOrDefault(b => b.Text.Replace("&", "") == button), action);
        }

        /// <summary>Runs an action while a user answers each modal form that comes up with the button that
        /// <paramref name="choose"/> picks (null: leaves the form open); a form's text is its title, its labels and
        /// the message of a message box.</summary>
        public static List<string> Answering(Func<Form, Button> choose, Action action)
        {
            List<string> answered = new List<string>();
            System.Windows.Forms.Timer user = new System.Windows.Forms.Timer { Interval = 100 };
            // The click runs after the tick (the window system fires no tick of a timer inside its own tick), so a
            // box that the click opens is answered too.
            int clicking = 0;
            user.Tick += (s, e) =>
            {
                if (clicking > 0)
                    return;
                foreach (Form box in System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
                {
                    Button button = choose(box);
                    if (button == null)
                        continue;
                    // Mono's message box draws its message itself
                    object message = box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)?.GetValue(box);
                    answered.Add(box.Text + ": " + string.Join(" ", AllControls(box).OfType<Label>().Select(l => l.Text).Concat(new[] { message as string }.Where(m => m != null))));
                    clicking++;
                    box.BeginInvoke((MethodInvoker)delegate
                    {
                        clicking--;
                        button.PerformClick();
                    });
                }
            };
            user.Start();
            try { action(); }
            finally { user.Stop(); user.Dispose(); }
            return answered;
        }

        /// <summary>Answers a form as a user does: the program's file dialog shows the folder, gets the file name
        /// typed in and is confirmed; any other form is confirmed with its accept button or its "OK" button.</summary>
        public static Button Confirm(Form form, string folder = null, string fileName = null)
        {
            List<Control> controls = AllControls(form).ToList();
            Torvolio.CyGUI.Controls.CatalogListView files = controls.OfType<Torvolio.CyGUI.Controls.CatalogListView>().FirstOrDefault();
            if (files != null && fileName != null)
            {
                files.CurrentPath = folder;
                controls.OfType<Torvolio.CyGUI.Controls.AutoCompleteComboBox>().Single().Text = fileName;
            }
            return form.AcceptButton as Button ?? controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "OK");
        }

        /// <summary>Runs an action while a user answers each file dialog that comes up by typing the given path as
        /// its file name and opening it; returns the texts of the dialogs answered.</summary>
        public static List<string> ChoosingFile(string path, Action action)
        {
            return Answering(form =>
            {
                Button open = AllControls(form).OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "Open");
                ComboBox name = AllControls(form).OfType<ComboBox>().FirstOrDefault(c => c.DropDownStyle == ComboBoxStyle.DropDown);
                if (open == null || name == null)
                    return null;
                name.Text = path;
                return open;
            }, action);
        }

        /// <summary>Feeds a point to the active document's current tool as the view does, through the tool's own
        /// input; returns the tool's result.</summary>
        public static Tool.Result Point(double x, double y, double z = 0)
        {
            Tool tool = CyApp.ActiveDocument.ToolStack.Peek();
            if (tool == null)
                throw new InvalidOperationException("no tool is running");
            tool.CurrentTransferPoint = new Vector3(x, y, z);
            Tool.Result result = tool.TransferPoint();
            tool.HandleToolResult(result);
            return result;
        }

        /// <summary>A user's mouse on a control: a button pressed, the mouse moved (with the buttons held) or
        /// a button released at (x, y) of its client area, raised as the window system raises it.</summary>
        public static void Mouse(Control control, string what, int x, int y, MouseButtons button = MouseButtons.Left)
        {
            System.Reflection.MethodInfo raise = typeof(Control).GetMethod("On" + what,
                System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic, null, new[] { typeof(MouseEventArgs) }, null);
            raise.Invoke(control, new object[] { new MouseEventArgs(button, what == "MouseMove" ? 0 : 1, x, y, 0) });
        }

        /// <summary>A key pressed and released on a control, as the window system raises it (dialog keys such as
        /// Escape first pass the control's ProcessDialogKey).</summary>
        public static void Key(Control control, Keys key)
        {
            System.Reflection.BindingFlags flags = System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic;
            bool handled = (bool)typeof(Control).GetMethod("ProcessDialogKey", flags).Invoke(control, new object[] { key });
            if (!handled)
                typeof(Control).GetMethod("OnKeyDown", flags).Invoke(control, new object[] { new KeyEventArgs(key) });
            typeof(Control).GetMethod("OnKeyUp", flags).Invoke(control, new object[] { new KeyEventArgs(key) });
        }

        /// <summary>A click: the button pressed and released at (x, y).</summary>
        public static void Click(Control control, int x, int y, MouseButtons button = MouseButtons.Left)
        {
            Mouse(control, "MouseDown", x, y, button);
            Mouse(control, "MouseUp", x, y, button);
        }

        /// <summary>Lets the window run its messages and timers for a while, as a user waits.</summary>
        public static void Wait(int milliseconds)
        {
            DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
            while (DateTime.Now < end)
            {
                System.Windows.Forms.Application.DoEvents();
                Thread.Sleep(10);
            }
        }

        /// <summary>The mouse moved to (x, y) of a control and left there, as a user rests it: the text of the tooltip the
        /// control shows then (null: none), read from the window of the control's own ToolTip (Mono's).</summary>
        public static string Rest(Control control, int x, int y)
        {
            Mouse(control, "MouseMove", x, y, MouseButtons.None);
            Wait(1500);
            System.Reflection.BindingFlags hidden = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
            ToolTip tip = control.GetType().GetFields(hidden).Where(f => f.FieldType == typeof(ToolTip)).Select(f => (ToolTip)f.GetValue(control)).SingleOrDefault();
            Control shown = tip == null ? null : (Control)typeof(ToolTip).GetField("tooltip_window", hidden).GetValue(tip);
            return shown != null && shown.Visible ? shown.Text : null;
        }

        /// <summary>The control as the screen shows it after a short wait (Graphics.CopyFromScreen).</summary>
        public static System.Drawing.Bitmap Screenshot(Control control)
        {
            Wait(500);
            System.Drawing.Rectangle screen = control.RectangleToScreen(control.ClientRectangle);
            var shot = new System.Drawing.Bitmap(screen.Width, screen.Height);
            using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(shot))
                graphics.CopyFromScreen(screen.Location, System.Drawing.Point.Empty, screen.Size);
            return shot;
        }

        /// <summary>Every control below a parent, depth first.</summary>
        public static IEnumerable<Control> AllControls(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                yield return control;
                foreach (Control child in AllControls(control))
                    yield return child;
            }
        }

        /// <summary>Adds the visible controls below a parent that lie outside it, are smaller than 8 pixels or lie
        /// over another visible control of their group; the groups, panels and option sets are looked into.</summary>
        public static void Misplaced(Control parent, List<string> misplaced)
        {
            List<Control> shown = parent.Controls.Cast<Control>().Where(c => c.Visible).ToList();
            foreach (Control control in shown)
            {
                if (!parent.ClientRectangle.Contains(control.Bounds) || control.Width < 8 || control.Height < 8
                    || shown.Any(c => c != control && c.Bounds.IntersectsWith(control.Bounds)))
                    misplaced.Add(parent.Name + "." + control.Name + control.Bounds);
                if (control is GroupBox || control.GetType() == typeof(Panel) || control is Infragistics.Win.UltraWinEditors.UltraOptionSet)
                    Misplaced(control, misplaced);
            }
        }
    }
}
