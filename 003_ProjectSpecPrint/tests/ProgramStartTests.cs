/*
 * Checks the program's start-up for functions 1, 2 and 3, and the recent-list and settings
 * helpers. Start<T> writes PSwin4.ini and runs Program.Main on a UI thread, with a timer that
 * waits for a window of the expected form type. The timer runs the test's checks on that window
 * and closes it, which lets Main return. The tests share PSwin4.ini, the settings file and the
 * static SpecPrintHost.ClosedCount. Each test therefore seeds what it needs and compares the
 * counter before and after a run.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ProjectSpecPrint.Util;
using SifDataBase;
using Xunit;

// the start tests share PSwin4.ini, the settings file and clsFile's static state with the database tests
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ProjectSpecPrint.Tests
{
    /// <summary>
    /// Starts the program through Program.Main as the host would (PSwin4.ini in the common
    /// application-data folder), looks at the window it opens, and closes it.
    /// </summary>
    public class ProgramStartTests : ProgramHarness
    {
        /// <summary>
        /// Unlike ProgramHarness.Run, these starts name the shipped templates folder beside the
        /// test binaries directly, not a scratch copy.
        /// </summary>
        static readonly string Templates = Path.Combine(Dir, "templates");
        static readonly string Template = Path.Combine(Templates, "Standard.xml");

        public ProgramStartTests() : base("psp-test-")
        {
        }

        /// <summary>
        /// Writes PSwin4.ini, runs Program.Main on a UI thread, and once a window of type T is
        /// shown, runs inspect on it and closes it. Any other window (a message box) fails the test.
        /// Returns the SIF database file the run created (null when none).
        /// </summary>
        static string Start<T>(string function, Action<T> inspect) where T : Form
        {
            WriteIni(Templates, function);
            Exception error = null;
            bool seen = false;
            string db = null;
            // RunMain allows 120 s, more than the timer's own limit of 200 ticks of 500 ms (100
            // s). The timer therefore normally closes the windows before the join gives up.
            RunMain(120, () =>
            {
                int ticks = 0;
                System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 500 };
                timer.Tick += delegate
                {
                    ticks++;
                    if (ticks > 200)
                        error = error ?? new TimeoutException("no window of the expected kind");
                    // A snapshot is iterated because Close removes forms from
                    // Application.OpenForms.
                    foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                    {
                        // Once past the limit, every window is closed, even one of type T, so that
                        // Main can return and the timeout is reported.
                        if (!(f is T) || ticks > 200)
                        {
                            error = error ?? new Exception("unexpected window: " + f.Text);
                            f.Close();
                        }
                        else if (f.Visible && ticks > 4)
                        {
                            // The fifth tick at the earliest (2.5 s) gives the window time to
                            // finish showing. The database path is read while the program still
                            // runs, so the caller can check after exit that the file was removed.
                            try { db = new clsFile().MDBPath(); seen = true; inspect((T)f); }
                            catch (Exception ex) { error = error ?? ex; }
                            timer.Stop();
                            f.Close();
                        }
                    }
                };
                return new[] { timer };
            }, ex => error = error ?? ex);
            // Main's own exception and any check failure arrive here as the inner exception.
            if (error != null)
                throw new Exception("start " + function + " failed", error);
            Assert.True(seen, "no " + typeof(T).Name + " was shown");
            Assert.True(Application.OpenForms.Count == 0, "a window is left open");
            return db;
        }

        [Fact]
        public void Function1_ShowsTheTemplatePickerWithTheDefaultTemplates()
        {
            // The host counter only grows, so a higher value after the run shows that closing told
            // the host.
            int closed = LanleVel.Host.SpecPrintHost.ClosedCount;
            Start<StartForm>("1", f =>
            {
                Assert.Equal(new[] { "Standard" }, Texts(Get<ListBox>(f, "DefaultTemplates").Items));
                Assert.Equal(new[] { "Line Item Listing", "Price Report" }, Texts(Get<ListBox>(f, "defaultReports").Items));
            });
            Assert.True(LanleVel.Host.SpecPrintHost.ClosedCount > closed, "the host was not told");
        }

        [Fact]
        public void Function2_PreviewsTheMostRecentReport_AndClosingEndsTheProgram()
        {
            // Function 2 previews the newest recent report, so that entry is seeded first.
            AppSettings.SaveList(AppGlobal.recentReports, new ArrayList { Template + "*Price Report" }, false);
            int closed = LanleVel.Host.SpecPrintHost.ClosedCount;
            string db = Start<MainForm>("2", f =>
            {
                // before any other action, the ribbon and the caption are the rendered preview's
                Assert.StartsWith("Preview Template:", f.Text);
                Assert.All(new[] { "rbtnPreviewPrint", "rbtnZoom" }, n => Assert.True(Items(f).First(i => i.Name == n).Enabled, n + " is disabled"));
            });
            Assert.NotNull(db);
            Assert.False(File.Exists(db), "the SIF database is left behind");
            Assert.True(LanleVel.Host.SpecPrintHost.ClosedCount > closed, "the host was not told");
        }

        [Fact]
        public void Function3_DesignsTheFirstTemplate_AndClosingRemovesTheSifDatabase()
        {
            string db = Start<MainForm>("3", f => Assert.True(f.Designer.Visible));
            Assert.NotNull(db);
            Assert.False(File.Exists(db), "the SIF database is left behind");
        }

        [Fact]
        public void RecentListsAndSettings_FollowTheirRules()
        {
            // A key never saved loads as an empty list.
            Assert.Empty(AppSettings.LoadList("nothing saved"));

            ArrayList list = new ArrayList();
            // R0 to R12 are added, then R5 again. The asserts expect newest first, a duplicate
            // moved to the front rather than repeated, and a cap of cMaxRecentFilesCount. So R5
            // leads and R12, the last added in the loop, is second.
            for (int i = 0; i < AppUtils.cMaxRecentFilesCount + 3; i++)
                AppUtils.AddRecentReports(Template + "*R" + i, list);
            AppUtils.AddRecentReports(Template + "*R5", list);
            Assert.Equal(AppUtils.cMaxRecentFilesCount, list.Count);
            Assert.Equal(Template + "*R5", list[0]);
            Assert.Equal(Template + "*R12", list[1]);
            Assert.Equal(1, list.Cast<string>().Count(s => s.EndsWith("*R5")));
            // AddRecentReports also stores the list under recentReports.
            Assert.Equal(list.Cast<string>(), AppSettings.LoadList(AppGlobal.recentReports).Cast<string>());

            string gone = Path.Combine(Dir, "gone.xml");
            // The flag is reset so that the next assert reflects only this call.
            AppSettings.changedList = false;
            ArrayList files = AppSettings.removeBadFiles(new ArrayList { Template, gone });
            Assert.Equal(new[] { Template }, files.Cast<string>());
            Assert.True(AppSettings.changedList);
            // Nothing removed gives null; a missing file's entry is dropped from a returned list.
            Assert.Null(AppSettings.removeBadReports(new ArrayList { Template + "*A" }));
            Assert.Equal(new[] { Template + "*A" }, AppSettings.removeBadReports(new ArrayList { gone + "*B", Template + "*A" }).Cast<string>());

            AppSettings.SaveList(AppGlobal.recentFiles, new ArrayList { gone, Template }, false);
            // The result is the file's index in the saved list, or -1 when it is absent.
            Assert.Equal(1, AppSettings.CheckRecentFiles(AppGlobal.recentFiles, Template));
            Assert.Equal(-1, AppSettings.CheckRecentFiles(AppGlobal.recentFiles, Path.Combine(Dir, "other.xml")));
        }
    }
}
