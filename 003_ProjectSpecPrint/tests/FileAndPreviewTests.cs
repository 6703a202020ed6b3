using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using C1.Win.C1Preview;
using C1.Win.C1Ribbon;
using ProjectSpecPrint.Util;
using Xunit;

namespace ProjectSpecPrint.Tests
{
    /// <summary>
    /// The designer's File menu, Options and About, and the preview's jobs: the program is started
    /// through Program.Main as the host starts it (PSwin4.ini naming the example SIF and a scratch
    /// copy of the default template folder) and driven through its ribbon items.
    /// </summary>
    public class FileAndPreviewTests : ProgramHarness
    {
        readonly string _template;                         // the program's name of the template copy

        public FileAndPreviewTests() : base("psp-file-")
        {
            // a taller detail section spreads the example SIF's three items over several pages
            File.WriteAllText(Path.Combine(_work, "Standard.xml"), File.ReadAllText(Path.Combine(Dir, "templates", "Standard.xml"))
                .Replace("Type=\"Detail\" Visible=\"True\" Height=\"300\"", "Type=\"Detail\" Visible=\"True\" Height=\"6000\""));
            // the program joins the ini's folder and the file name with a backslash
            _template = _work + "\\Standard.xml";
        }


        static int PdfPages(string file)
        {
            return Regex.Matches(File.ReadAllText(file), @"/Type\s*/Page(?!s)").Count;
        }

        static string[] Reports(MainForm f)
        {
            return Texts(Get<ReportList>(f, "_reportList").Items);
        }

        static RibbonItem Recent(MainForm f, string file)
        {
            return Get<RibbonApplicationMenu>(f, "ramMain").RightPaneItems.Cast<RibbonItem>().FirstOrDefault(i => (i.Tag as string) == file);
        }

        [Fact]
        public void FileMenu_SavesSavesAsClosesNewOpensAndReopensRecentFiles_ThenExits()
        {
            string copy = Path.Combine(_work, "Copy.xml"), gone = Path.Combine(_work, "Gone.xml"), empty = Path.Combine(_work, "Empty.xml");
            int closed = LanleVel.Host.SpecPrintHost.ClosedCount;
            Run("3", f =>
            {
                Assert.Equal(new[] { "Line Item Listing", "Price Report" }, Reports(f));

                // Save: the change is written to the template
                Click(f, "rbtnLandscape");
                Assert.EndsWith("*", f.Text.Substring(0, f.Text.IndexOf(" - [")));
                Click(f, "rbtnSave");
                Assert.Contains("Orientation=\"Landscape\"", File.ReadAllText(_template));
                Assert.DoesNotContain("*", f.Text.Substring(0, f.Text.IndexOf(" - [")));

                // Save As: a new file with every report, first in the recent files
                AnswerFile(copy);
                Click(f, "rbtnSaveAs");
                Assert.Equal(2, Regex.Matches(File.ReadAllText(copy), "<Report ").Count);
                Assert.Equal(copy, AppSettings.LoadList(AppGlobal.recentFiles)[0]);
                Assert.NotNull(Recent(f, copy));

                // Open cancelled, or of a file without reports (its message, from the dialog or the recent files), keeps the template and its name
                _answers.Enqueue(d => d.Controls.OfType<Button>().First(b => b.Text == "Cancel").PerformClick());
                Click(f, "rbtnOpen");
                File.WriteAllText(empty, "<Reports />");
                AnswerFile(empty);
                Answer(DialogResult.OK);
                Click(f, "rbtnOpen");
                Assert.Contains("Cannot find any reports in '" + empty + "'", _shown.Last());
                Assert.Equal(2, Reports(f).Length);
                Answer(DialogResult.OK);
                Recent(f, empty).PerformClick();
                Assert.Equal(2, Reports(f).Length);
                Click(f, "rbtnSave");
                Assert.Contains("Copy.xml", f.Text);
                Assert.Equal("<Reports />", File.ReadAllText(empty));

                // Close asks to save a change: Cancel keeps all, Yes saves and closes
                Click(f, "rbtnPortrait");
                Answer(DialogResult.Cancel);
                Click(f, "rbtnClose");
                Assert.Equal(2, Reports(f).Length);
                Answer(DialogResult.Yes);
                Click(f, "rbtnClose");
                Assert.Empty(Reports(f));
                Assert.Null(f.Designer.Report);
                Assert.Contains("Orientation=\"Portrait\"", File.ReadAllText(copy));

                // Open: the chosen template's reports, first in the recent files
                AnswerFile(_template);
                Click(f, "rbtnOpen");
                Assert.Equal(new[] { "Line Item Listing", "Price Report" }, Reports(f));
                Assert.Equal(_template, AppSettings.LoadList(AppGlobal.recentFiles)[0]);

                // New asks to save a change: No drops it
                Click(f, "rbtnPortrait");
                Answer(DialogResult.No);
                Click(f, "rbtnNew");
                Assert.Empty(Reports(f));
                Assert.Contains("Orientation=\"Landscape\"", File.ReadAllText(_template));

                // the recent files: one opens; one that has gone is removed with its message
                Recent(f, copy).PerformClick();
                Assert.Equal(2, Reports(f).Length);
                Assert.Contains("Copy.xml", f.Text);
                File.Copy(copy, gone);
                AnswerFile(gone);
                Click(f, "rbtnOpen");
                File.Delete(gone);
                Answer(DialogResult.OK);
                Recent(f, gone).PerformClick();
                Assert.Contains("has been removed from the recent file list", _shown.Last());
                Assert.Null(Recent(f, gone));
                Assert.DoesNotContain(gone, AppSettings.LoadList(AppGlobal.recentFiles).Cast<string>());
                Recent(f, _template).PerformClick();

                // Exit asks to save a change
                Click(f, "rbtnPortrait");
                Answer(DialogResult.No);
                Click(f, "rbtnExit");
                Assert.True(f.IsDisposed);
            });
            Assert.Contains("Orientation=\"Landscape\"", File.ReadAllText(_template));
            Assert.Equal(_template + "*Line Item Listing", AppSettings.LoadList(AppGlobal.recentReports)[0]);
            Assert.True(LanleVel.Host.SpecPrintHost.ClosedCount > closed, "the host was not told");
        }

        [Fact]
        public void ClosingTheWindow_AsksToSave_RecordsTheRecentReport_AndTellsTheHost()
        {
            AppSettings.SaveList(AppGlobal.recentFiles, new ArrayList { _template }, false);
            int closed = LanleVel.Host.SpecPrintHost.ClosedCount;
            Run("3", f =>
            {
                Get<ReportList>(f, "_reportList").SelectedIndex = 1;
                Click(f, "rbtnLandscape");
                Answer(DialogResult.Cancel);
                f.Close();
                Assert.False(f.IsDisposed);
                Assert.Equal(closed, LanleVel.Host.SpecPrintHost.ClosedCount);
                Answer(DialogResult.Yes);
                f.Close();
                Assert.True(f.IsDisposed);
            });
            Assert.Contains("Orientation=\"Landscape\"", File.ReadAllText(_template));
            Assert.Equal(_template + "*Price Report", AppSettings.LoadList(AppGlobal.recentReports)[0]);
            Assert.Equal(closed + 1, LanleVel.Host.SpecPrintHost.ClosedCount);

            // a new report's changes dropped on closing: no recent report names it
            Run("3", f =>
            {
                Click(f, "rbtnNewReport");
                Answer(DialogResult.No);
                f.Close();
            });
            Assert.Equal(_template + "*Price Report", AppSettings.LoadList(AppGlobal.recentReports)[0]);
        }

        static CheckBox Check(Form f, string text)
        {
            return All(f).OfType<CheckBox>().First(c => c.Text == text);
        }

        [Fact]
        public void Options_ApplyToTheDesigner_AndAreThereAtTheNextStart_AndAboutShowsTheProgram()
        {
            Dictionary<string, string> saved = null;
            Run("3", f =>
            {
                Assert.True(f.Designer.Grid.Visible);
                // Cancel changes nothing
                _answers.Enqueue(o => { Check(o, "Show grid").Checked = false; o.DialogResult = DialogResult.Cancel; });
                Click(f, "rbtnOptions");
                Assert.True(f.Designer.Grid.Visible);
                // OK applies the changes
                _answers.Enqueue(o =>
                {
                    Check(o, "Show grid").Checked = false;
                    Check(o, "Save changes before exporting").Checked = true;
                    Check(o, "Sort the report list").Checked = true;
                    All(o).OfType<ComboBox>().First(c => c.Items.Contains("PDF")).SelectedItem = "PDF";
                    All(o).OfType<Button>().First(b => b.Text == "OK").PerformClick();
                });
                Click(f, "rbtnOptions");
                Assert.False(f.Designer.Grid.Visible);
                Assert.True(f._autoSave);
                Assert.True(f.SortReportList);
                Assert.Equal(4, f._defaultExportIndex);

                // About names the program and its version
                Answer(DialogResult.OK);
                Click(f, "rbtnAbout");
                Assert.Contains("About ProjectSpec Print", _shown.Last());
                Assert.Contains("Version " + typeof(MainForm).Assembly.GetName().Version, _shown.Last());
                saved = Preferences(f);
            });
            Run("3", f =>
            {
                Assert.False(f.Designer.Grid.Visible);
                Assert.True(f._autoSave);
                Assert.True(f.SortReportList);
                Assert.Equal(4, f._defaultExportIndex);
                // every preference comes back as it was saved
                Assert.Equal(saved, Preferences(f));
            });
        }

        static Dictionary<string, string> Preferences(MainForm f)
        {
            UserPreferences p = new UserPreferences(f);
            return TypeDescriptor.GetProperties(p).Cast<PropertyDescriptor>()
                .ToDictionary(d => d.Name, d => d.Converter.ConvertToInvariantString(d.GetValue(p)));
        }

        [Fact]
        public void Preview_RendersNavigatesFindsPrintsExportsAndReturnsToTheDesigner()
        {
            AppSettings.SaveList(AppGlobal.recentReports, new ArrayList { _template + "*Price Report" }, false);
            string[] before = Pdfs();
            string[] newPdfs = new string[0];
            int pages = 0;
            Run("2", f =>
            {
                C1PreviewPane preview = Get<C1PreviewPane>(f, "_preview");

                // render: the selected report with the SIF's data
                Assert.True(preview.Visible);
                Assert.False(f.Designer.Visible);
                C1.C1Report.C1Report doc = (C1.C1Report.C1Report)preview.Document;
                Assert.Equal("Price Report", doc.ReportName);
                pages = preview.PageCount;
                Assert.True(pages >= 2, "pages: " + pages);
                Assert.Contains(preview.FindText("DSK6030"), h => h.Key == 0);

                // navigation: next, the page-number box, last, first, then back and forward through the views
                Click(f, "rbtnNextPage");
                Assert.Equal(1, preview.StartPageIdx);
                RibbonEditBox pageNo = Get<RibbonEditBox>(f, "rebPageNo");
                Assert.Equal("2", pageNo.Text);
                pageNo.Text = "1";
                Call(f, "RibbonItem_ChangeCommitted", pageNo, EventArgs.Empty);
                Assert.Equal(0, preview.StartPageIdx);
                Click(f, "rbtnLastPage");
                Assert.Equal(pages - 1, preview.StartPageIdx);
                Click(f, "rbtnPreviousView");
                Assert.Equal(0, preview.StartPageIdx);
                Click(f, "rbtnNextView");
                Assert.Equal(pages - 1, preview.StartPageIdx);
                Click(f, "rbtnFirstPage");
                Assert.Equal(0, preview.StartPageIdx);

                // zoom from the zoom menu
                Click(f, "rbtnZoom/200%");
                Assert.Equal(2f, preview.Zoom);
                Assert.Equal("200%", Items(f).First(i => i.Name == "rlblZoom").Text);

                // hand and text-select tools
                Click(f, "rbtnTextSelectTool");
                Assert.Equal(MouseModeEnum.TextSelection, preview.MouseMode);
                Click(f, "rbtnHandTool");
                Assert.Equal(MouseModeEnum.Pan, preview.MouseMode);

                // the find panel: shown with its search box active; a search lists the hits
                Click(f, "rbtnPreviewFind");
                Control panel = Get<Control>(f, "ptspMain");
                Assert.True(panel.Visible);
                TextBox search = (TextBox)panel.Controls[0].Controls[2];
                Assert.Same(search, f.ActiveControl);
                search.Text = "FIL3D";
                ((Button)panel.Controls[0].Controls[3]).PerformClick();
                Assert.Equal(new[] { "Page 2: FIL3D" }, ((ListBox)panel.Controls[1]).Items.Cast<object>().Select(o => o.ToString()));

                // print: CUPS-PDF writes the pages to a PDF
                Click(f, "rbtnPreviewPrint");

                // export to each format of the Export To menu
                foreach (string export in new[] { "Paged HTML,htm", "HTML,htm", "PDF,pdf", "Text,txt", "TIFF,tif", "Paged Text,txt" })
                {
                    string[] e = export.Split(',');
                    AnswerFile(Path.Combine(_work, e[0].Replace(" ", "") + "." + e[1]));
                    Click(f, "rbtnPreviewExport/" + e[0]);
                }

                // closing the preview returns to the designer
                Click(f, "rbtnClosePreview");
                Assert.True(f.Designer.Visible);
                Assert.False(preview.Visible);
                Assert.Equal("Price Report", f.Designer.Report.ReportName);

                // Export... (drill-down HTML) saves a changed template first only with auto-save on;
                // a format without a provider writes nothing
                Click(f, "rbtnLandscape");
                Click(f, "rbtnPreview");
                AnswerFile(Path.Combine(_work, "Unsaved.htm"));
                Click(f, "rbtnExportReport");
                Assert.DoesNotContain("Orientation=\"Landscape\"", File.ReadAllText(_template));
                f._autoSave = true;
                AnswerFile(Path.Combine(_work, "DrillDown.htm"));
                Click(f, "rbtnExportReport");
                Assert.Contains("Orientation=\"Landscape\"", File.ReadAllText(_template));
                AnswerFile(Path.Combine(_work, "Excel.xls"));
                Click(f, "rbtnExportReport");
                Assert.False(File.Exists(Path.Combine(_work, "Excel.xls")));

                // the printed PDF appears in the print folder
                for (int i = 0; i < 100 && (newPdfs.Length == 0 || !QueueEmpty()); i++)
                {
                    Thread.Sleep(200);
                    newPdfs = Pdfs().Except(before).ToArray();
                }
            });
            try
            {
                Assert.Single(newPdfs);
                Assert.Equal(pages, PdfPages(newPdfs[0]));
            }
            finally
            {
                foreach (string p in newPdfs)
                    File.Delete(p);
            }

            string text = File.ReadAllText(Path.Combine(_work, "Text.txt"));
            Assert.Contains("Lakeside Office Interiors", text);
            Assert.Contains("CHR200", text);
            Assert.Equal(pages - 1, File.ReadAllText(Path.Combine(_work, "PagedText.txt")).Count(c => c == '\f'));
            Assert.Contains("DSK6030", File.ReadAllText(Path.Combine(_work, "HTML.htm")));
            Assert.Contains("DSK6030", File.ReadAllText(Path.Combine(_work, "PagedHTML.htm")));
            Assert.True(File.Exists(Path.Combine(_work, "PagedHTML_2.htm")));
            Assert.Equal(pages, PdfPages(Path.Combine(_work, "PDF.pdf")));
            Assert.Equal("II*", File.ReadAllText(Path.Combine(_work, "TIFF.tif")).Substring(0, 3));
            // text keeps its point size at 150 dpi: the 16-pt title's letters stand some 30 px tall
            using (System.Drawing.Bitmap tif = new System.Drawing.Bitmap(Path.Combine(_work, "TIFF.tif")))
            {
                int[] ink = Enumerable.Range(70, 50).Where(y => Enumerable.Range(0, 600).Any(x => tif.GetPixel(x, y).GetBrightness() < 0.5f)).ToArray();
                Assert.InRange(ink.Last() - ink.First() + 1, 27, 35);
            }
            Assert.Contains("DSK6030", File.ReadAllText(Path.Combine(_work, "DrillDown.htm")));
            Assert.Contains("DSK6030", File.ReadAllText(Path.Combine(_work, "Unsaved.htm")));
        }
    }
}
