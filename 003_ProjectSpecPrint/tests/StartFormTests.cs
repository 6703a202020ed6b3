/*
 * Drives the real template picker end to end: each test writes PSwin4.ini, runs Program.Main on a
 * UI thread, and hands Run a script of Steps that a WinForms timer applies, one at a time, to the
 * window in front. A step waits until that window has been shown and stayed in front for its Wait
 * ticks and its Ready test passes; its action is then posted to the window, and a step that fails
 * or a step that is never reached closes every form and fails the test. Steps are built by On for
 * a form type, Message for message boxes, Choose, Click and Tab for the picker's controls, and
 * OpenTemplate with Answer for the file dialog. After the program ends, tests check the lists
 * stored through AppSettings and the files left on disk.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ProjectSpecPrint.Util;
using Xunit;

namespace ProjectSpecPrint.Tests
{
    /// <summary>
    /// The template picker's jobs: the program is started with function 1 on a copy of the default
    /// templates, and a script of steps drives the windows it shows, one step at a time.
    /// </summary>
    public class StartFormTests : ProgramScratch
    {
        readonly string _templates, _template;
        static readonly string Desktop = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
        /// <summary>
        /// Set only when this test created the Desktop folder, so Dispose removes only a folder it
        /// made.
        /// </summary>
        readonly string _desktop;
        /// <summary>
        /// Run passes these to WriteIni, so a test changes them before calling Run.
        /// </summary>
        string _function = "1", _sif = "Example.sif";      // what PSwin4.ini names

        public StartFormTests() : base("psp-start-")
        {
            // Each test gets its own template folder holding a copy of the shipped Standard.xml,
            // so tests can change or delete it freely.
            _templates = Path.Combine(_work, "templates");
            Directory.CreateDirectory(_templates);
            _template = Path.Combine(_templates, "Standard.xml");
            File.Copy(Path.Combine(Dir, "templates", "Standard.xml"), _template);
            // Mono's file dialog falls back to the Desktop, and says so when there is none (as in a fresh home)
            if (!Directory.Exists(Desktop))
                Directory.CreateDirectory(_desktop = Desktop);
        }

        public override void Dispose()
        {
            base.Dispose();
            // Directory.Delete without the recursive flag throws if anything was left in the
            // folder.
            if (_desktop != null)
                Directory.Delete(_desktop);
        }

        /// <summary>One step of a script: when ready on the window in front, act on it.</summary>
        class Step
        {
            /// <summary>
            /// Checked on each tick against the window in front; returning true lets the step run.
            /// </summary>
            public Func<Form, bool> Ready;
            public Action<Form> Act;
            /// <summary>
            /// Used only in the error messages, to say which step was not reached or failed.
            /// </summary>
            public string Name;
            /// <summary>
            /// Ticks the front window must stay unchanged first: stable is 0 on the tick a window
            /// comes to the front, so with Wait 2 the step runs on the third such tick at the
            /// earliest, 400 ms after it appeared.
            /// </summary>
            public int Wait = 2;
        }

        static bool Shown(Form f)
        {
            // Reads Mono's private shown_raised field, which the Form sets once Shown has been
            // raised, so a window still loading is not acted on.
            return (bool)typeof(Form).GetField("shown_raised", Any).GetValue(f);
        }

        static Step On<T>(string name, Action<T> act, Func<T, bool> ready = null) where T : Form
        {
            // Ready also checks the form's type, so Act can cast safely; a ready predicate can
            // wait for outside conditions, since it runs on every tick.
            return new Step { Name = name, Ready = f => f is T && (ready == null || ready((T)f)), Act = f => act((T)f) };
        }

        /// <summary>Answers the message box in front, whose text must contain the given text.</summary>
        static Step Message(string text)
        {
            return new Step { Name = "message " + text, Ready = f => MessageText(f) != null, Act = f =>
                {
                    Assert.Contains(text, MessageText(f));
                    // Setting DialogResult on a modal form closes it, which answers the message
                    // box as OK.
                    f.DialogResult = DialogResult.OK;
                } };
        }

        /// <summary>
        /// Returns null for any window that is not Mono's message box form, which is how Message
        /// tells a message box apart.
        /// </summary>
        static string MessageText(Form f)
        {
            if (f.GetType().Name != "MessageBoxForm")
                return null;
            return (string)f.GetType().GetField("msgbox_text", Any).GetValue(f);
        }

        /// <summary>
        /// Writes PSwin4.ini for the function on the test's template folder and runs Program.Main on a
        /// UI thread. Each tick, when the next step is ready on the visible window in front, its
        /// action is posted to that window. The steps must end the program.
        /// </summary>
        void Run(params Step[] steps)
        {
            // The ini is rewritten on each Run, so changes to _function and _sif take effect.
            WriteIni(_templates, _function, _sif);
            Exception error = null;
            // next is the index of the step to run; ticks counts since the last step ran; stable
            // counts ticks with the same window in front.
            int next = 0, ticks = 0, stable = 0;
            Form last = null;
            RunMain(120, () =>
            {
                System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 200 };
                timer.Tick += delegate
                {
                    List<Form> shown = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList();
                    // 100 ticks at 200 ms gives each step about 20 seconds; on timeout or an error
                    // caught in a step, every open form is closed so Program.Main can end.
                    if (++ticks > 100 || error != null)
                    {
                        // The first error is kept; the message names the step reached and every
                        // visible window with its message text.
                        error = error ?? new TimeoutException("step " + next + " (" + (next < steps.Length ? steps[next].Name : "end")
                            + ") not reached; shown: " + string.Join(", ", shown.Select(f => f.Text + " " + MessageText(f))));
                        foreach (Form f in Application.OpenForms.Cast<Form>().Reverse().ToList())
                            f.Close();
                        return;
                    }
                    // a window is taken once shown (its Load done) and in front for some ticks
                    Form front = shown.LastOrDefault();
                    stable = front == last ? stable + 1 : 0;
                    last = front;
                    // Math.Min keeps the Wait lookup in range once next reaches the end; the next
                    // >= steps.Length test then stops further steps.
                    if (front == null || !Shown(front) || stable < steps[Math.Min(next, steps.Length - 1)].Wait || next >= steps.Length || !steps[next].Ready(front))
                        return;
                    Step step = steps[next++];
                    // ticks restarts so the time limit applies to each step, not to the whole
                    // script.
                    ticks = 0;
                    // The action is posted rather than run inside the tick, so the tick returns at
                    // once even when the action opens a modal window, whose own message loop keeps
                    // the timer running.
                    front.BeginInvoke((Action)(() =>
                    {
                        // An exception here cannot reach the test thread directly, so it is stored
                        // and handled on the next tick.
                        try { step.Act(front); }
                        catch (Exception ex) { error = error ?? new Exception("step " + step.Name + " failed", ex); }
                    }));
                };
                return new[] { timer };
            }, ex => error = error ?? ex);
            // Run throws here only after Program.Main has returned, with the stored error as the
            // inner exception.
            if (error != null)
                throw new Exception("the picker's script failed", error);
            // Every step must have run and no window may remain, or the script did not end the
            // program as intended.
            Assert.Equal(steps.Length, next);
            Assert.True(Application.OpenForms.Count == 0, "a window is left open");
        }

        static Step Choose(string report)
        {
            return On<StartForm>("choose " + report, f =>
            {
                ListBox reports = Get<ListBox>(f, "defaultReports");
                // A report name that is not listed gives IndexOf -1, which clears the selection.
                reports.SelectedIndex = Texts(reports.Items).ToList().IndexOf(report);
            });
        }

        static Step Click(string button)
        {
            return On<StartForm>("click " + button, f => Get<Button>(f, button).PerformClick());
        }

        static Step Cancel()
        {
            return Click("Cancel");
        }

        string Recent(string report)
        {
            // A recent entry is the template path and the report name joined by "*"; the backslash
            // is built into the path as shown, on every platform.
            return _templates + "\\Standard.xml*" + report;
        }

        /// <summary>Clicks "Open Template..."; Answer then chooses the file in the dialog.</summary>
        static Step OpenTemplate(string file)
        {
            // Calls the Open_Click handler directly rather than clicking a button.
            return new Step { Name = "open " + file, Ready = f => f is StartForm, Act = f => Call(f, "Open_Click", f, EventArgs.Empty) };
        }

        static Step Answer(string file)
        {
            // Mono's dialog lists its folder on a thread of its own, which fails if the dialog closes first
            return new Step { Name = "choose " + file, Ready = f => f.Text == "Open report template file" && !MonoFileDialog.Listing(f), Act = f => TypeFileName(f, file) };
        }

        static void MouseDown(Control c, int x, int y, MouseButtons button = MouseButtons.Left)
        {
            // Raises the protected OnMouseDown as a single click at (x, y), relative to the
            // control.
            Raise(c, "OnMouseDown", new MouseEventArgs(button, 1, x, y, 0));
        }

        static Step Tab(int index)
        {
            // The tests use index 0 for the default templates, 1 for the user's templates and 2
            // for recent reports.
            return On<StartForm>("tab " + index, f => Get<TabControl>(f, "tabControl1").SelectedIndex = index);
        }

        [Theory]
        [InlineData("1")]
        [InlineData("2")]  // function 2 with no recent report opens the picker
        public void DefaultTab_Print_PrintsTheChosenReportToThePrinter_AndReturnsToThePicker(string function)
        {
            _function = function;
            string[] before = Pdfs();
            string[] printed = null;
            // The wait step's predicate records the PDFs that are new since the start, and holds
            // until at least one exists and the print queue is empty.
            Run(Choose("Price Report"), Click("Print"),
                On<StartForm>("back in the picker", f => { }, f => (printed = Pdfs().Except(before).ToArray()).Length > 0 && QueueEmpty()),
                Cancel());
            try
            {
                // the report's page, not a blank one (about 1 KB)
                Assert.Contains(printed, pdf => new FileInfo(pdf).Length > 10000);
                Assert.Equal(Recent("Price Report"), AppSettings.LoadList(AppGlobal.recentReports)[0]);
            }
            finally
            {
                // The printed files are removed even when the checks above fail.
                foreach (string pdf in printed)
                    File.Delete(pdf);
            }
        }

        [Fact]
        public void DefaultTab_Print_OfAnEmptySif_GivesItsMessage_AndEndsTheProgram()
        {
            File.WriteAllText(_sif = Path.Combine(_work, "Empty.sif"), "");
            // The message box is the last step because the program ends after it, and Run requires
            // the steps to end the program.
            Run(Choose("Price Report"), Click("Print"), Message("Creating SIF database failed"));
        }

        [Fact]
        public void DefaultTab_Preview_ShowsTheChosenReport_AndRecordsIt()
        {
            Run(Choose("Price Report"), Click("Preview"),
                On<MainForm>("preview", f =>
                {
                    // _preview is a private field of MainForm, reached by name.
                    C1.Win.C1Preview.C1PreviewPane preview = Get<C1.Win.C1Preview.C1PreviewPane>(f, "_preview");
                    Assert.True(preview.Visible);
                    Assert.Equal("Price Report", ((C1.C1Report.C1Report)preview.Document).ReportName);
                    Assert.True(preview.PageCount > 0);
                    f.Close();
                }),
                Cancel());
            Assert.Equal(Recent("Price Report"), AppSettings.LoadList(AppGlobal.recentReports)[0]);
        }

        [Fact]
        public void DefaultTab_Edit_OpensTheDesignerOnTheChosenReport_AndRecordsIt()
        {
            Run(Choose("Price Report"), Click("Edit"),
                On<MainForm>("designer", f =>
                {
                    Assert.True(f.Designer.Visible);
                    Assert.Equal("Price Report", f.Designer.Report.ReportName);
                    f.Close();
                }),
                On<StartForm>("back in the picker", f => Assert.Equal("Price Report", Get<ListBox>(f, "defaultReports").SelectedItem.ToString())),
                Cancel());
            Assert.Equal(Recent("Price Report"), AppSettings.LoadList(AppGlobal.recentReports)[0]);
        }

        [Fact]
        public void DefaultTab_ClickOnEmptySpaceClearsTheChoice_AndAGoneTemplateGivesItsMessage()
        {
            File.WriteAllText(Path.Combine(_templates, "Broken.xml"), "<Reports>");   // not listed
            Run(On<StartForm>("click below the templates and the reports", f =>
                {
                    ListBox templates = Get<ListBox>(f, "DefaultTemplates"), reports = Get<ListBox>(f, "defaultReports");
                    Assert.Equal(new[] { "Standard" }, Texts(templates.Items));
                    // A click at y 150 falls below the listed items, which clears the report
                    // choice and selectedSubReport but keeps the template.
                    MouseDown(reports, 5, 150);
                    Assert.Equal(-1, reports.SelectedIndex);
                    Assert.Null(Get<string>(f, "selectedSubReport"));
                    reports.SelectedIndex = 0;   // the template is still chosen
                    Assert.NotNull(Get<string>(f, "selectedFile"));
                    // Clearing the template also empties the reports and clears selectedFile.
                    MouseDown(templates, 5, 150);
                    Assert.Equal(-1, templates.SelectedIndex);
                    Assert.Empty(reports.Items);
                    Assert.Null(Get<string>(f, "selectedFile"));
                    Get<Button>(f, "Print").PerformClick();   // nothing chosen: nothing happens
                    templates.SelectedIndex = 0;
                    // The template is deleted after it is chosen, so the next Print finds its file
                    // gone.
                    File.Delete(_template);
                }),
                Click("Print"), Message("The selected template does not exist."),
                Cancel());
            // Nothing was printed, so no recent report was recorded.
            Assert.Empty(AppSettings.LoadList(AppGlobal.recentReports));
        }

        [Fact]
        public void UserTab_OpenTemplate_AddsTheChosenFile_ListsItsReports_AndSkipsOnesListed()
        {
            // Empty.xml holds no reports and is refused with a message; Mine.xml is a copy of
            // Standard.xml, with its two reports.
            string mine = Path.Combine(_work, "Mine.xml"), empty = Path.Combine(_work, "Empty.xml");
            File.Copy(_template, mine);
            File.WriteAllText(empty, "<Reports />");
            // a refused file first: it is not kept with the good one
            Run(Tab(1), OpenTemplate(empty), Answer(empty), Message("Cannot find any reports in '" + empty + "'"),
                OpenTemplate(mine), Answer(mine),
                On<StartForm>("listed", f =>
                {
                    Assert.Equal(new[] { "Mine" }, Get<ListView>(f, "lstUserTemplate").Items.Cast<ListViewItem>().Select(i => i.Text));
                    Assert.Equal(new[] { "Line Item Listing", "Price Report" }, Get<ListView>(f, "lstUserReport").Items.Cast<ListViewItem>().Select(i => i.Text));
                    Assert.Equal(mine, Get<string>(f, "selectedFile"));
                    // Adding a template selects it together with its first report.
                    Assert.Equal("Line Item Listing", Get<string>(f, "selectedSubReport"));
                }),
                OpenTemplate(mine), Answer(mine),
                On<StartForm>("not twice", f => Assert.Equal(1, Get<ListView>(f, "lstUserTemplate").Items.Count)),
                Cancel());
            // Only the accepted template is saved in the userTemplate list.
            Assert.Equal(new[] { mine }, AppSettings.LoadList("userTemplate").Cast<string>());
        }

        [Fact]
        public void UserTab_EachTemplateShowsItsOwnReports_EditKeepsTheChoice_AndReportsThatFailAreNotListed()
        {
            // other renames one report so its report list differs from Mine's; broken puts an x at
            // the start of every Left value, so each report in it fails to load.
            string mine = Path.Combine(_work, "Mine.xml"), other = Path.Combine(_work, "Other.xml"),
                upper = Path.Combine(_work, "Upper.XML"), broken = Path.Combine(_work, "Broken.xml");
            File.Copy(_template, mine);
            File.WriteAllText(other, File.ReadAllText(_template).Replace("Price Report", "Other Report"));
            File.Copy(_template, upper);
            File.WriteAllText(broken, File.ReadAllText(_template).Replace(" Left=\"", " Left=\"x"));
            // Mine is already saved as a user template, so it is listed when the tab opens.
            AppSettings.SaveList("userTemplate", new ArrayList { mine }, false);
            // Selects the user template whose text matches the name and deselects the others.
            Func<string, Step> choose = name => On<StartForm>("choose " + name, f =>
            {
                foreach (ListViewItem item in Get<ListView>(f, "lstUserTemplate").Items)
                    item.Selected = item.Text == name;
            });
            // Upper.XML is not taken
            Run(Tab(1), OpenTemplate(other), Answer(other), OpenTemplate(upper), Answer(upper),
                choose("Other"), choose("Mine"),
                On<StartForm>("Mine's reports", f =>
                {
                    Assert.Equal(new[] { "Line Item Listing", "Price Report" }, Get<ListView>(f, "lstUserReport").Items.Cast<ListViewItem>().Select(i => i.Text));
                    Assert.Equal(mine, Get<string>(f, "selectedFile"));
                }),
                Click("Edit"), On<MainForm>("designer", f => f.Close()),
                On<StartForm>("Mine still chosen", f => Assert.Equal(mine, Get<string>(f, "selectedFile"))),
                OpenTemplate(broken), Answer(broken),   // listed first, and chosen as it is added
                Message("Failed to load report '"), Message("Failed to load report '"),
                On<StartForm>("none listed", f => Assert.Empty(Get<ListView>(f, "lstUserReport").Items)),
                Cancel());
        }

        [Fact]
        public void UserTab_DeleteFromTheContextMenu_RemovesTheTemplateFromTheList()
        {
            string mine = Path.Combine(_work, "Mine.xml");
            File.Copy(_template, mine);
            AppSettings.SaveList("userTemplate", new ArrayList { mine }, false);
            Run(Tab(1), On<StartForm>("delete", f =>
                {
                    ListView templates = Get<ListView>(f, "lstUserTemplate");
                    Assert.Equal(1, templates.Items.Count);
                    // A right click at (5, 5) lands on the only item before the context menu is
                    // used.
                    MouseDown(templates, 5, 5, MouseButtons.Right);
                    ContextMenuStrip menu = templates.ContextMenuStrip;
                    // OnItemClicked is protected, so it is invoked by reflection with the menu's
                    // first item.
                    typeof(ToolStrip).GetMethod("OnItemClicked", Any)
                        .Invoke(menu, new object[] { new ToolStripItemClickedEventArgs(menu.Items[0]) });
                    Assert.Empty(templates.Items);
                }),
                Cancel());
            Assert.Empty(AppSettings.LoadList("userTemplate"));
        }

        [Fact]
        public void UserTab_SaveAsDefault_CopiesTheAddedAndTheSelectedFiles_WithoutOverwriting()
        {
            // The user's files live in their own folder, including a Standard.xml with the same
            // name as the default template.
            string users = Path.Combine(_work, "user");
            Directory.CreateDirectory(users);
            string mine = Path.Combine(users, "Mine.xml"), other = Path.Combine(users, "Other.xml"), standard = Path.Combine(users, "Standard.xml");
            foreach (string f in new[] { mine, other })
                File.Copy(_template, f);
            File.WriteAllText(standard, File.ReadAllText(_template).Replace("Price Report", "Changed Report"));
            AppSettings.SaveList("userTemplate", new ArrayList { other }, false);
            string kept = File.ReadAllText(_template);
            // Other, listed at the start, is the selected one; then Mine is added (and selected), then the
            // user's own Standard.xml, which must not overwrite the default one
            Run(Tab(1), Click("SaveAsDefault"), OpenTemplate(mine), Answer(mine), Click("SaveAsDefault"),
                OpenTemplate(standard), Answer(standard), Click("SaveAsDefault"),
                Tab(0), On<StartForm>("defaults", f => Assert.Equal(new[] { "Mine", "Other", "Standard" }, Texts(Get<ListBox>(f, "DefaultTemplates").Items))),
                Cancel());
            // The default Standard.xml keeps its text even though a file of the same name was
            // saved as default.
            Assert.Equal(kept, File.ReadAllText(_template));
        }

        [Fact]
        public void RecentTab_ListsTheReportsWhoseFileExists_AndOpensTheChosenOne()
        {
            string gone = Path.Combine(_work, "gone.xml");
            // The middle entry points to a file that does not exist, and it must not be listed.
            AppSettings.SaveList(AppGlobal.recentReports, new ArrayList { Recent("Price Report"), gone + "*Gone", Recent("Line Item Listing") }, false);
            Run(Tab(2), On<StartForm>("choose", f =>
                {
                    ListView recent = Get<ListView>(f, "lstRecentTemplate");
                    Assert.Equal(new[] { "Line Item Listing", "Price Report" }, recent.Items.Cast<ListViewItem>().Select(i => i.Text));
                    recent.Items[0].Selected = true;
                }),
                Click("Preview"),
                On<MainForm>("preview", f =>
                {
                    Assert.Equal("Line Item Listing", ((C1.C1Report.C1Report)Get<C1.Win.C1Preview.C1PreviewPane>(f, "_preview").Document).ReportName);
                    f.Close();
                }),
                Cancel());
            // Previewing a recent report moves it to the front of the recent list.
            Assert.Equal(Recent("Line Item Listing"), AppSettings.LoadList(AppGlobal.recentReports)[0]);
        }
    }
}
