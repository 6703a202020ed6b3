using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using C1.Win.C1Ribbon;
using ProjectSpecPrint.Util;
using Xunit;

namespace ProjectSpecPrint.Tests
{
    /// <summary>
    /// What every start of the program in a test needs: a scratch folder, no settings file left from
    /// another test, and PSwin4.ini written as the host writes it and put back as it was afterwards.
    /// </summary>
    public abstract class ProgramScratch : IDisposable
    {
        protected static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string IniPath = Path.Combine(Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "LanleVel"), "PSwin4.ini");

        readonly string _oldIni;
        protected readonly string _work;

        protected ProgramScratch(string name)
        {
            _work = Path.Combine(Path.GetTempPath(), name + Guid.NewGuid().ToString("N"));
            _oldIni = File.Exists(IniPath) ? File.ReadAllText(IniPath) : null;
            Directory.CreateDirectory(_work);
            if (File.Exists(AppSettings.SettingsFile))
                File.Delete(AppSettings.SettingsFile);
        }

        public virtual void Dispose()
        {
            if (_oldIni != null)
                File.WriteAllText(IniPath, _oldIni);
            else if (File.Exists(IniPath))
                File.Delete(IniPath);
            Directory.Delete(_work, true);
        }

        protected const BindingFlags Any = BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance;

        protected static T Get<T>(object o, string field)
        {
            return (T)o.GetType().GetField(field, Any).GetValue(o);
        }

        protected static void Call(object o, string method, params object[] args)
        {
            o.GetType().GetMethod(method, Any, null, args.Select(a => a.GetType()).ToArray(), null).Invoke(o, args);
        }

        /// <summary>Raises a control's event through its protected On… method, as Windows Forms does.</summary>
        protected static void Raise(Control c, string on, EventArgs e)
        {
            c.GetType().GetMethod(on, Any, null, new[] { e.GetType() }, null).Invoke(c, new object[] { e });
        }

        protected static string[] Texts(IEnumerable items)
        {
            return items.Cast<object>().Select(i => i.ToString()).ToArray();
        }

        /// <summary>In Mono's file dialog, the file name is typed and Open/Save clicked, as a user would.</summary>
        protected static void TypeFileName(Form dialog, string path)
        {
            dialog.Controls.OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle != ComboBoxStyle.DropDownList).Text = path;
            dialog.Controls.OfType<Button>().First(b => b.Text == "Open" || b.Text == "Save").PerformClick();
        }

        /// <summary>PSwin4.ini naming the example SIF, the template folder and the function.</summary>
        protected static void WriteIni(string templates, string function, string sif = "Example.sif")
        {
            Directory.CreateDirectory(Path.GetDirectoryName(IniPath));
            File.WriteAllText(IniPath, string.Format("[Printer]\r\nTempPrintDocument={0}\r\nXML Template Directory={1}\r\nFunction={2}\r\n",
                Path.Combine(Dir, sif), templates, function));
        }

        /// <summary>The PDFs in the folder CUPS-PDF prints into: ~/PDF of the job's owner (the passwd home, not $HOME).</summary>
        protected static string[] Pdfs()
        {
            string entry = File.ReadLines("/etc/passwd").First(l => l.StartsWith(Environment.UserName + ":"));
            string folder = Path.Combine(entry.Split(':')[5], "PDF");
            return Directory.Exists(folder) ? Directory.GetFiles(folder, "*.pdf") : new string[0];
        }

        /// <summary>CUPS-PDF writes a file while its job runs: the file is whole once the queue is empty.</summary>
        protected static bool QueueEmpty()
        {
            var lpstat = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("lpstat", "-o") { UseShellExecute = false, RedirectStandardOutput = true });
            string jobs = lpstat.StandardOutput.ReadToEnd();
            lpstat.WaitForExit();
            return jobs.Trim() == "";
        }

        /// <summary>
        /// Runs Program.Main on a UI thread with the timers that drive it (made and started on that
        /// thread, disposed when Main returns); what Main throws goes to failed.
        /// </summary>
        protected static void RunMain(int seconds, Func<System.Windows.Forms.Timer[]> timers, Action<Exception> failed)
        {
            Thread ui = new Thread(() =>
            {
                System.Windows.Forms.Timer[] running = timers();
                foreach (System.Windows.Forms.Timer t in running)
                    t.Start();
                try { typeof(MainForm).Assembly.EntryPoint.Invoke(null, null); }
                catch (Exception ex) { failed(ex); }
                foreach (System.Windows.Forms.Timer t in running)
                    t.Dispose();
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            Assert.True(ui.Join(TimeSpan.FromSeconds(seconds)), "the program did not end");
        }
    }

    /// <summary>
    /// Starts the program through Program.Main as the host starts it (PSwin4.ini naming the example
    /// SIF and a scratch copy of the default template folder) and drives it through its ribbon items,
    /// answering its dialogs from a queue.
    /// </summary>
    public abstract class ProgramHarness : ProgramScratch
    {
        protected readonly Queue<Action<Form>> _answers = new Queue<Action<Form>>();
        protected readonly List<string> _shown = new List<string>();  // caption and text of every dialog shown

        protected ProgramHarness(string name) : base(name)
        {
        }

        protected static IEnumerable<Control> All(Control c)
        {
            return c.Controls.Cast<Control>().SelectMany(k => new[] { k }.Concat(All(k)));
        }

        protected static IEnumerable<RibbonItem> Items(MainForm f)
        {
            return (IEnumerable<RibbonItem>)typeof(MainForm).GetMethod("AllRibbonItems", Any).Invoke(f, null);
        }

        /// <summary>Clicks a ribbon item (by name, or "menu/entry" for a drop-down's entry) as a user can: it must be enabled.</summary>
        protected static void Click(MainForm f, string name)
        {
            string[] part = name.Split('/');
            RibbonItem item = Items(f).First(i => i.Name == part[0]);
            if (part.Length > 1)
                item = Items(f).First(i => i.Parent == item && i.Text == part[1]);
            Assert.True(item.Enabled, name + " is disabled");
            item.PerformClick();
        }

        /// <summary>The next dialog gets this result.</summary>
        protected void Answer(DialogResult result)
        {
            _answers.Enqueue(f => f.DialogResult = result);
        }

        /// <summary>The next dialog is a file dialog: the file name is typed and Open/Save clicked.</summary>
        protected void AnswerFile(string path)
        {
            _answers.Enqueue(f => TypeFileName(f, path));
        }

        protected static string DialogText(Form f)
        {
            FieldInfo text = f.GetType().GetField("msgbox_text", Any);
            return f.Text + ": " + (text != null ? text.GetValue(f) : string.Join(" ", All(f).Select(c => c.Text)));
        }

        /// <summary>
        /// Writes PSwin4.ini (the example SIF, the scratch template folder, the function), runs
        /// Program.Main on a UI thread and, once the designer's window shows, runs the script on it;
        /// the window is closed after the script unless the script closed it. Dialogs get the queued
        /// answers in turn; a dialog with no answer left fails the test (and is answered No).
        /// </summary>
        protected void Run(string function, Action<MainForm> script, bool dropChanges = false)
        {
            WriteIni(_work, function);
            Exception error = null;
            bool ran = false;
            RunMain(100, () =>
            {
                int ticks = 0, seen = 0;
                HashSet<Form> answered = new HashSet<Form>();
                System.Windows.Forms.Timer dialogs = new System.Windows.Forms.Timer { Interval = 100 };
                dialogs.Tick += delegate
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                    {
                        if (f is MainForm || !f.Visible || MonoFileDialog.Listing(f) || !answered.Add(f))
                            continue;
                        _shown.Add(DialogText(f));
                        if (_answers.Count > 0)
                        {
                            try { _answers.Dequeue()(f); }
                            catch (Exception ex) { error = error ?? ex; f.DialogResult = DialogResult.Cancel; }
                        }
                        else
                        {
                            error = error ?? new Exception("unexpected window: " + DialogText(f));
                            f.DialogResult = DialogResult.No;
                        }
                    }
                    if (++ticks > 900)
                    {
                        error = error ?? new TimeoutException("the program did not end");
                        foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                            f.Close();
                    }
                };
                System.Windows.Forms.Timer start = new System.Windows.Forms.Timer { Interval = 200 };
                start.Tick += delegate
                {
                    MainForm m = Application.OpenForms.OfType<MainForm>().FirstOrDefault();
                    if (m == null || !m.Visible || ++seen < 3)
                        return;
                    start.Stop();
                    ran = true;
                    try { script(m); }
                    catch (Exception ex) { error = error ?? ex; }
                    if (dropChanges)
                    {
                        _answers.Clear();
                        Answer(DialogResult.No);
                    }
                    if (!m.IsDisposed && m.Visible)
                        m.Close();
                };
                return new[] { dialogs, start };
            }, ex => error = error ?? ex);
            if (error != null)
                throw new Exception("function " + function + " failed; dialogs: " + string.Join(" | ", _shown), error);
            Assert.True(ran, "the designer's window was not shown");
            if (!dropChanges)
                Assert.Empty(_answers);
            Assert.True(Application.OpenForms.Count == 0, "a window is left open");
        }

    }
}
