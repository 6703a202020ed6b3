/*
 * Drives the designer end to end: each test starts the program through Run with function "3", then
 * works the form the way a user would. It raises the protected mouse, drag-drop, key and
 * label-edit handlers by name, clicks ribbon items, and queues answers for the dialogs those
 * actions open. It then asserts on the C1Report the designer holds, on the report list and on the
 * property grid. The helpers build on each other: In finds a point inside a section band, and
 * Drag, Pick, Drop and Refused all start from that point. An answer must be queued before the
 * action that opens its dialog, and warning texts are read afterwards from the last entry of
 * _shown. The report-list drag test uses real X server input, so it needs an X display and the
 * libX11 and libXtst libraries.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using C1.C1Report;
using C1.Win.C1Ribbon;
using ProjectSpecPrint.Util;
using Xunit;

namespace ProjectSpecPrint.Tests
{
    /// <summary>
    /// The designer's editing jobs: the program is started through Program.Main as the host
    /// starts it (function 3, the example SIF, a scratch copy of the default templates) and driven
    /// through its field lists, the designer's mouse and drop handlers and the ribbon's items.
    /// </summary>
    public class DesignerTests : ProgramHarness
    {
        /// <summary>
        /// Each test gets its own work folder; later tests that save or exit read the edited
        /// template back from this Standard.xml in _work. File.Copy throws if the file is already
        /// there, so _work must start without one.
        /// </summary>
        public DesignerTests() : base("psp-design-")
        {
            File.Copy(Path.Combine(Dir, "templates", "Standard.xml"), Path.Combine(_work, "Standard.xml"));
        }

        #region driving the program

        /// <summary>Runs the script on the designer (function 3), then closes it dropping the changes.</summary>
        void Run(Action<MainForm> script)
        {
            // Tests that check what was saved (embedded images, exit with save) call Run("3",
            // script) directly instead of going through this overload with true.
            Run("3", script, true);
        }

        /// <summary>The next dialog is the expression editor: the expression is typed and OK clicked.</summary>
        void AnswerExpression(string expression)
        {
            // The handler runs against the next dialog shown, so this must be called before the
            // click that opens the expression editor. Single() requires the dialog to hold exactly
            // one TextBox and throws otherwise.
            _answers.Enqueue(d =>
            {
                All(d).OfType<TextBox>().Single().Text = expression;
                All(d).OfType<Button>().First(b => b.Text == "OK").PerformClick();
            });
        }

        /// <summary>A client point inside a section's band of the designer, dx/dy pixels from its top-left.</summary>
        static Point In(MainForm f, SectionTypeEnum type, int dx = 2, int dy = 2)
        {
            // Walks down the fixed column x = 40 one pixel at a time, up to 3000, and stops at the
            // first row hit-tested inside the wanted section with SectionY > 0. That makes y - 1
            // the band's top row, so the defaults land 2 px right and 1 px down from it: a first
            // positive row at y = 121 gives (42, 122).
            for (int y = 0; y < 3000; y++)
            {
                var hit = f.Designer.HitTest(40, y);
                if (hit.Section != null && hit.Section.Type == type && hit.SectionY > 0)
                    return new Point(40 + dx, y - 1 + dy);
            }
            // Reached only when no row up to 3000 falls inside that section, for example when the
            // section is hidden or the band lies below the scan.
            throw new Exception("no " + type + " band");
        }

        /// <summary>Drags a rectangle on the designer, from a point in a section by (w, h) pixels.</summary>
        static Field Drag(MainForm f, SectionTypeEnum type, int dx = 2, int w = 60, int h = 10)
        {
            // b is the release point, w pixels right of and h pixels below the press point; with h
            // = 0 and a press on a field, the drag moves that field instead of drawing a new one.
            Point a = In(f, type, dx), b = new Point(a.X + w, a.Y + h);
            // The events are raised in the order a real drag produces them (down, a single move to
            // the end point, up), so the designer sees one rubber-band or move gesture.
            Raise(f.Designer, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, a.X, a.Y, 0));
            Raise(f.Designer, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, b.X, b.Y, 0));
            // The real cursor is also moved to the release point in screen coordinates, matching
            // the event arguments for any handler that reads Cursor.Position.
            Cursor.Position = f.Designer.PointToScreen(b);
            Raise(f.Designer, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, b.X, b.Y, 0));
            // SingleOrDefault gives null when nothing is selected after the release (a refused
            // field) and throws if more than one field ended up selected.
            return f.Designer.SelectedFields.SingleOrDefault();
        }

        /// <summary>Clicks the designer at a point in a section (a field there, or the section); outside all sections with no type.</summary>
        static void Pick(MainForm f, SectionTypeEnum? type, int dx = 2, int dy = 2)
        {
            // With no type the click goes to (5, 2990), near the end of the range In scans; the
            // tests use it to select the report itself, which the grid shows as ReportInfor.
            Point a = type == null ? new Point(5, 2990) : In(f, type.Value, dx, dy);
            // A down and an up at the same point with no move in between is a click, which selects
            // the field under the point or, if there is none, the section.
            Raise(f.Designer, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, a.X, a.Y, 0));
            Raise(f.Designer, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, a.X, a.Y, 0));
        }

        /// <summary>Types a text into a ribbon combo or edit box and commits it.</summary>
        static void Commit(MainForm f, string name, string text)
        {
            // Commit is found through reflection with the Any binding flags and invoked on the
            // first ribbon item with that name. First throws if no item has the name.
            typeof(RibbonTextItem).GetMethod("Commit", Any).Invoke(Items(f).First(i => i.Name == name), new object[] { text });
        }

        /// <summary>Presses an item of a field list and drops it on a section of the designer.</summary>
        static double Drop(MainForm f, string list, string item, SectionTypeEnum type, int dx = 2)
        {
            // The list is climbed parent by parent to its docking tab page, which is shown so the
            // list is visible and has a layout. A list not on such a page ends the loop with a
            // NullReferenceException.
            ListBox lb = Get<ListBox>(f, list);
            Control page = lb;
            while (!(page is C1.Win.C1Command.C1DockingTabPage))
                page = page.Parent;
            ((C1.Win.C1Command.C1DockingTabPage)page).Show();
            // Pumps pending messages so the page switch and the list's layout are done before item
            // rectangles are read.
            Application.DoEvents();
            // Scrolls the item to the top so its rectangle is inside the visible list. An item not
            // in the list gives index -1 here.
            lb.TopIndex = lb.Items.IndexOf(item);
            Rectangle r = lb.GetItemRectangle(lb.Items.IndexOf(item));
            // Presses 5 px in from the item's left edge, halfway down its height, the way a user
            // starts dragging an item out of the list.
            Raise(lb, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + r.Height / 2, 0));
            // The press must have selected the item, because the drop below carries the ListBox
            // rather than the item text.
            Assert.Equal(item, lb.SelectedItem);
            // c is the drop point in designer client coordinates, and p is the same point on
            // screen, because DragEventArgs carries screen coordinates.
            Point c = In(f, type, dx), p = f.Designer.PointToScreen(c);
            // The DataObject wraps the ListBox control itself, and the Move effect is offered and
            // chosen.
            Raise(f.Designer, "OnDragDrop", new DragEventArgs(new DataObject(lb), 0, p.X, p.Y, DragDropEffects.Move, DragDropEffects.Move));
            // Returns the drop point's x within its section, so the caller can check where the new
            // field was placed.
            return f.Designer.HitTest(c.X, c.Y).SectionX;
        }

        /// <summary>Clicks a field tool and drags in a section its rules forbid: the field is refused with a warning naming the section.</summary>
        void Refused(MainForm f, string tool, SectionTypeEnum type, int dx)
        {
            // The tool is clicked first, and OK is queued for the warning box before the drag that
            // triggers it. The section name in the expected text is the enum's ToString, for
            // example "cannot be placed in Header section.".
            Click(f, tool);
            Answer(DialogResult.OK);
            Drag(f, type, dx);
            Assert.Contains("cannot be placed in " + type + " section.", _shown.Last());
        }

        /// <summary>
        /// The Fields indexer returns null for an unknown name, which the tests use to assert that
        /// a field is absent.
        /// </summary>
        static Field Field(MainForm f, string name)
        {
            return f.Designer.Report.Fields[name];
        }

        #endregion

        [Fact]
        public void FieldLists_ShowTheSifFieldsByGroup_AndDroppingOneAddsACalculatedField_OrRefusesIt()
        {
            // Relies on the example SIF and the default templates: the groups' items come from the
            // SIF database, and the field names checked below follow the "sifData_" + column +
            // counter pattern.
            Run(f =>
            {
                // the field lists: the SIF database's fields, each in its group
                Assert.Contains("Part_Number", Get<ListBox>(f, "lstDetailPart").Items.Cast<string>());
                Assert.Contains("Tag_1", Get<ListBox>(f, "lstDetailTagging").Items.Cast<string>());
                Assert.Contains("Ship_City", Get<ListBox>(f, "lstShippingInfo").Items.Cast<string>());
                Assert.Contains("List_Price", Get<ListBox>(f, "lstPriceList").Items.Cast<string>());
                Assert.Contains("Total_Sell_Price", Get<ListBox>(f, "lstTotalPrice").Items.Cast<string>());
                // a detail field dropped on Detail: a calculated field at the drop point
                double x = Drop(f, "lstDetailPart", "Generic_Code", SectionTypeEnum.Detail, 30);
                // The first field made from Generic_Code gets the suffix 1.
                Field part = Field(f, "sifData_Generic_Code1");
                Assert.NotNull(part);
                Assert.True(part.Calculated);
                Assert.Equal("Generic_Code", part.Text);
                // The new field's Left only has to lie within 180 units either side of the drop
                // point's SectionX, not match it exactly.
                Assert.InRange(part.Left, x - 180, x + 180);
                Assert.Equal(SectionTypeEnum.Detail, part.Section);
                Assert.Null(part.Format);
                Assert.Equal(new[] { part }, f.Designer.SelectedFields);
                // " * - [" in the window title is the mark for unsaved changes.
                Assert.Contains(" * - [", f.Text);
                // a money field is currency-formatted
                Drop(f, "lstCustomerSell", "Sell_Price", SectionTypeEnum.Detail, 200);
                Assert.Equal("Currency", Field(f, "sifData_Sell_Price1").Format);
                // a detail field outside Detail, or a general field in Detail, is refused with its warning
                int count = f.Designer.Report.Fields.Count;
                // Each refused drop shows one warning box, so one OK is queued before each.
                Answer(DialogResult.OK);
                Drop(f, "lstDetailTagging", "Tag_1", SectionTypeEnum.Header);
                Assert.Contains("Detail field must be dropped to the Detail Section.", _shown.Last());
                Answer(DialogResult.OK);
                Drop(f, "lstProjectInfo", "Company_Name", SectionTypeEnum.Detail);
                Assert.Contains("General field can not be dropped to the Detail Section.", _shown.Last());
                Assert.Equal(count, f.Designer.Report.Fields.Count);
                // a general field in the page footer is added
                Drop(f, "lstShippingInfo", "Ship_City", SectionTypeEnum.PageFooter);
                Field city = Field(f, "sifData_Ship_City1");
                Assert.Equal(SectionTypeEnum.PageFooter, city.Section);
                // a refused field asks nothing more and leaves the selection, even when its text is in that section
                Field(f, "fldPage").Text = "Tag_1";
                Answer(DialogResult.OK);
                Drop(f, "lstDetailTagging", "Tag_1", SectionTypeEnum.PageFooter);
                Assert.Same(city, Field(f, "sifData_Ship_City1"));
                // a field already in the section asks first: No takes it out again, Yes keeps it
                Answer(DialogResult.No);
                Drop(f, "lstDetailPart", "Part_Number", SectionTypeEnum.Detail, 400);
                Assert.Contains("Part_Number has already in Detail section.", _shown.Last());
                Assert.Null(Field(f, "sifData_Part_Number1"));
                Answer(DialogResult.Yes);
                Drop(f, "lstDetailPart", "Part_Number", SectionTypeEnum.Detail, 400);
                Assert.Equal(SectionTypeEnum.Detail, Field(f, "sifData_Part_Number1").Section);
            });
        }
    

        [Fact]
        public void RibbonFieldTools_CreateEachKindOfField_AndRefuseItWhereItsRulesForbid()
        {
            // An 8x8 bitmap is saved as a real file so the unbound picture tool has a path to
            // load.
            string png = Path.Combine(_work, "logo.png");
            using (Bitmap b = new Bitmap(8, 8))
                b.Save(png);
            // The custom field list is saved before Run starts the program; the ribbon item for it
            // is later found by its Gradient Tag.
            AppSettings.SaveList("customfields", new ArrayList { "C1;C1.C1Report.CustomFields.Gradient" }, false);
            Run(f =>
            {
                C1Report r = f.Designer.Report;
                Click(f, "rbtnFieldLabel");
                Field fld = Drag(f, SectionTypeEnum.Header, 300);
                Assert.Equal("Label1", fld.Text);
                Assert.False(fld.Calculated);

                Click(f, "rbtnFieldDataField/Generic_Code");
                fld = Drag(f, SectionTypeEnum.Detail, 2);
                Assert.Equal("Generic_Code", fld.Text);
                Assert.True(fld.Calculated);
                // a calculated Sum() is currency, and refused in Detail with the warning
                AnswerExpression("Sum(Quantity)");
                Refused(f, "rbtnFieldCalculated", SectionTypeEnum.Detail, 100);
                Assert.DoesNotContain(r.Fields, o => o.Text == "Sum(Quantity)");
                AnswerExpression("Sum(Quantity)");
                Click(f, "rbtnFieldCalculated");
                fld = Drag(f, SectionTypeEnum.PageFooter, 2);
                Assert.Equal("Sum(Quantity)", fld.Text);
                Assert.Equal("Currency", fld.Format);
                // a bar code only in Detail
                Refused(f, "rbtnFieldBarCode/Enterprise_Code", SectionTypeEnum.Header, 2);
                Click(f, "rbtnFieldBarCode/Enterprise_Code");
                Assert.Equal(BarCodeEnum.Code39, Drag(f, SectionTypeEnum.Detail, 100).BarCode);

                Click(f, "rbtnFieldCheckBox/Record_Number");
                Assert.Equal(CheckBoxEnum.CheckBox, Drag(f, SectionTypeEnum.Detail, 200).CheckBox);
                Click(f, "rbtnFieldRtf/Enterprise_Description");
                Assert.True(Drag(f, SectionTypeEnum.Detail, 300).RTF);

                AnswerFile(png);
                Click(f, "rbtnFieldUnboundPicture");
                Assert.Equal(png, Drag(f, SectionTypeEnum.Header, 400).Picture);
                // bound pictures: their names, and their scripts in the section's OnPrint; Complete only in Detail
                Refused(f, "rbtnFieldBoundPicture/Complete", SectionTypeEnum.Header, 500);
                Assert.Null(r.Fields["CompletePicture"]);
                Assert.DoesNotContain("CompletePicture", r.Sections.Header.OnPrint ?? "");
                Click(f, "rbtnFieldBoundPicture/Complete");
                Assert.Equal("CompletePicture", Drag(f, SectionTypeEnum.Detail, 400).Name);
                Click(f, "rbtnFieldBoundPicture/Pictures");
                Assert.Equal("BoundPictureField", Drag(f, SectionTypeEnum.Detail, 500).Name);
                Assert.Contains("CompletePicture.Picture = CompletePicPath", r.Sections.Detail.OnPrint);
                Assert.Contains("BoundPictureField.Picture = ImageFile", r.Sections.Detail.OnPrint);
                // a line slants as it was dragged, unless it is flat
                Click(f, "rbtnFieldLine");
                // A 60 by 40 drag down and to the right gives Backslash; the 60 by 2 drag below is
                // flat and gives NoSlant.
                fld = Drag(f, SectionTypeEnum.Header, 2, 60, 40);
                Assert.Equal(LineSlantEnum.Backslash, fld.LineSlant);
                Assert.Equal(BorderStyleEnum.Solid, fld.BorderStyle);
                Click(f, "rbtnFieldLine");
                Assert.Equal(LineSlantEnum.NoSlant, Drag(f, SectionTypeEnum.Header, 100, 60, 2).LineSlant);

                Click(f, "rbtnFieldRectangle");
                Assert.Equal(BorderStyleEnum.Solid, Drag(f, SectionTypeEnum.Header, 200).BorderStyle);
                Click(f, "rbtnFieldPageBreak");
                Assert.Equal(ForcePageBreakEnum.After, Drag(f, SectionTypeEnum.Detail, 600).ForcePageBreak);
                Click(f, "rbtnFieldGradient");
                Assert.IsType<C1.C1Report.CustomFields.Gradient>(Drag(f, SectionTypeEnum.Header, 300));
                Click(f, "rbtnFieldSubReport/Price Report");
                Assert.Equal("Price Report", Drag(f, SectionTypeEnum.PageFooter, 200).Subreport.ReportName);
                // the record counter: only in Detail, with its OnOpen and OnPrint lines
                Refused(f, "rbtnRecordPerPage", SectionTypeEnum.Header, 500);
                Assert.DoesNotContain("RecordPerPage1", r.OnOpen ?? "");
                Click(f, "rbtnRecordPerPage");
                // The record counter field is named RecordPerPage1 and adds a reset to the
                // report's OnOpen and an increment to Detail's OnPrint.
                Assert.Equal("RecordPerPage1", Drag(f, SectionTypeEnum.Detail, 150).Name);
                Assert.Contains("RecordPerPage1.Value = 0 ", r.OnOpen);
                Assert.Contains("RecordPerPage1.Value = RecordPerPage1.Value  + 1 ", r.Sections.Detail.OnPrint);
                // the item number: only in Detail, with its Header and Detail scripts
                Refused(f, "rbtnItemNumber", SectionTypeEnum.PageFooter, 300);
                Click(f, "rbtnItemNumber");
                // The item number field takes the name held in AppGlobal.ItemLineNumber. Its
                // counter _cnt is reset in Header OnFormat and written in Detail OnFormat.
                Assert.Equal(AppGlobal.ItemLineNumber, Drag(f, SectionTypeEnum.Detail, 350).Name);
                Assert.Contains("Item.Text =  _cnt", r.Sections.Detail.OnFormat);
                Assert.Contains("_cnt = 1", r.Sections.Header.OnFormat);

                Click(f, "rbtnFieldCommonCalculated/" + CommonFields.PageNofM);
                Assert.Equal("\"Page \" & [Page] & \" of \" & [Pages]", Drag(f, SectionTypeEnum.PageFooter, 400).Text);
                // a custom field from the settings
                Items(f).First(i => i.Tag is C1.C1Report.CustomFields.Gradient).PerformClick();
                fld = Drag(f, SectionTypeEnum.Header, 500);
                Assert.Equal("Custom1", fld.Name);
                Assert.IsType<C1.C1Report.CustomFields.Gradient>(fld);
            });
        }
    

        [Fact]
        public void Preview_EvaluatesTheExpressions_RunsTheScripts_AndDrawsSubreports()
        {
            // The original SIF text is kept so the finally block can write it back even when the
            // run fails.
            string png = Path.Combine(_work, "desk.png"), sif = Path.Combine(Dir, "Example.sif"), example = File.ReadAllText(sif);
            using (Bitmap b = new Bitmap(8, 8))
            {
                using (Graphics g = Graphics.FromImage(b))
                    g.Clear(Color.Lime);
                b.Save(png);
            }
            // the desk has a picture (a SIF line ImageFile=<path>), the other items none
            File.WriteAllText(sif, example.Replace("QT=2", "QT=2\r\nImageFile=" + png));
            try
            {
                Run(f =>
                {
                    // Starts from an empty new report, so only the fields added below print.
                    Click(f, "rbtnNewReport");
                    Click(f, "rbtnItemNumber");
                    Drag(f, SectionTypeEnum.Detail, 2);
                    Click(f, "rbtnRecordPerPage");
                    Drag(f, SectionTypeEnum.Detail, 480);
                    // The expression combines the item number field, the record counter's value
                    // and Quantity * List_Price into one text per record.
                    AnswerExpression("[Item] & \"/\" & RecordPerPage1.Value & \". \" & Part_Number & \": \" & Quantity * List_Price");
                    Click(f, "rbtnFieldCalculated");
                    Drag(f, SectionTypeEnum.Detail, 100, 300);
                    Click(f, "rbtnFieldBoundPicture/Pictures");
                    Drag(f, SectionTypeEnum.Detail, 420, 40, 40);
                    Click(f, "rbtnFieldPageBreak");
                    // A page-break field in Detail forces a new page after each record, which is
                    // why the preview has three pages.
                    Drag(f, SectionTypeEnum.Detail, 540);
                    Click(f, "rbtnFieldCommonCalculated/" + CommonFields.PageNofM);
                    Drag(f, SectionTypeEnum.PageFooter, 2, 150);
                    Click(f, "rbtnFieldCommonCalculated/" + CommonFields.Date);
                    Drag(f, SectionTypeEnum.PageFooter, 200, 250);
                    Click(f, "rbtnFieldSubReport/Price Report");
                    Drag(f, SectionTypeEnum.Header, 2, 600);
                    Click(f, "rbtnPreview");

                    C1.Win.C1Preview.C1PreviewPane preview = Get<C1.Win.C1Preview.C1PreviewPane>(f, "_preview");
                    C1Report doc = (C1Report)preview.Document;
                    // Three records with a break after each give three pages.
                    Assert.Equal(3, preview.PageCount);
                    // item number and record counter from the scripts, and the product of two columns, one item a page
                    Assert.Equal(new[] { "0 1/1. DSK6030: 1700", "1 2/2. CHR200: 1680", "2 3/3. FIL3D: 610" }, preview.FindText(": ").Select(h => h.Key + " " + h.Value));
                    // "Page n of 3" has to be on page n - 1, and exactly once.
                    Assert.Equal(new[] { 0, 1, 2 }, new[] { 1, 2, 3 }.Select(n => preview.FindText("Page " + n + " of 3").Single().Key));
                    // The date field's text is matched in the "MMMM d, yyyy" invariant-culture
                    // form, once per page.
                    Assert.Equal(3, preview.FindText(DateTime.Today.ToString("MMMM d, yyyy", System.Globalization.CultureInfo.InvariantCulture)).Count);
                    // the bound picture only where the item has one
                    Func<int, bool> lime = p =>
                    {
                        Bitmap page = (Bitmap)doc.PageImages[p];
                        for (int x = 0; x < page.Width; x += 3)
                            for (int y = 0; y < page.Height; y += 3)
                                if (page.GetPixel(x, y).ToArgb() == Color.Lime.ToArgb())
                                    return true;
                        return false;
                    };
                    // Page 0 holds the item with the picture line, and page 1 an item without one.
                    Assert.True(lime(0));
                    Assert.False(lime(1));
                    // the subreport: its own title and records on the first page
                    Assert.Contains(preview.FindText("Price Report"), h => h.Key == 0);
                    Assert.Contains(preview.FindText("FIL3D"), h => h.Key == 0 && h.Value == "FIL3D");
                });
            }
            finally
            {
                File.WriteAllText(sif, example);
            }
        }

        [Fact]
        public void Save_WithEmbedImages_WritesAPictureFileIntoTheTemplate_AndOpenReadsItBack()
        {
            string png = Path.Combine(_work, "logo.png"), template = Path.Combine(_work, "Standard.xml");
            using (Bitmap b = new Bitmap(8, 8))
                b.Save(png);
            Run("3", f =>
            {
                // Embedding images is on at start; with it, the save is expected to write the
                // picture itself into the template.
                Assert.True(f._embedImages);
                AnswerFile(png);
                Click(f, "rbtnFieldUnboundPicture");
                string name = Drag(f, SectionTypeEnum.Header, 400).Name;
                Click(f, "rbtnFieldGradient");
                string gradient = Drag(f, SectionTypeEnum.Header, 200).Name;
                Click(f, "rbtnItemNumber");
                Drag(f, SectionTypeEnum.Detail, 350);
                Click(f, "rbtnSave");
                // The picture file is deleted before reopening, so the picture read back can only
                // come from the saved template.
                File.Delete(png);
                // The file answer must be queued before the Open click shows its file dialog.
                AnswerFile(template);
                Click(f, "rbtnOpen");
                Assert.IsAssignableFrom<Image>(f.Designer.Report.Fields[name].Picture);
                // read back, a gradient and the item number show in the property grid as when made
                PropertyGrid grid = Get<PropertyGrid>(f, "_propGrid");
                // The selection is set directly, and the grid then has to show the same wrapper
                // type as for a newly made field.
                f.Designer.SelectedFields = new[] { f.Designer.Report.Fields[gradient] };
                Assert.IsType<C1.C1Report.CustomFields.Gradient>(grid.SelectedObject);
                f.Designer.SelectedFields = new[] { f.Designer.Report.Fields[AppGlobal.ItemLineNumber] };
                Assert.IsType<ItemLineNumberField>(grid.SelectedObject);
            });
        }

        [Fact]
        public void Selection_ShowsInThePropertyGrid_ThroughTheWrappers_OrRaw_AndEditsThereChangeTheReport()
        {
            Run(f =>
            {
                // Which object each pick hits depends on the Standard template's layout: Detail at
                // x+100 is fldPart_Number, the page header at (100, 8) is lblPart_Number, and
                // Header at (300, 55) is empty and so gives the section.
                PropertyGrid grid = Get<PropertyGrid>(f, "_propGrid");
                C1Report r = f.Designer.Report;
                Pick(f, SectionTypeEnum.Detail, 100);
                Assert.Equal(new[] { r.Fields["fldPart_Number"] }, f.Designer.SelectedFields);
                Assert.IsType<CalculatedField>(grid.SelectedObject);
                Pick(f, SectionTypeEnum.PageHeader, 100, 8);
                Assert.IsType<LabelField>(grid.SelectedObject);
                Pick(f, SectionTypeEnum.Header, 300, 55);
                Assert.IsType<SectionField>(grid.SelectedObject);
                Pick(f, null);
                Assert.IsType<ReportInfor>(grid.SelectedObject);
                // the background picture's page setting is picked from its values, not with a picture editor
                object picture = TypeDescriptor.GetProperties(grid.SelectedObject)["BackgroundPicture"].GetValue(grid.SelectedObject);
                Assert.Null(TypeDescriptor.GetProperties(picture)["PictureShow"].GetEditor(typeof(System.Drawing.Design.UITypeEditor)));
                // an edit in the grid changes the report
                Pick(f, SectionTypeEnum.PageHeader, 100, 8);
                // Setting Text through the wrapper's descriptor changes the underlying field in
                // the report.
                TypeDescriptor.GetProperties(grid.SelectedObject)["Text"].SetValue(grid.SelectedObject, "Part No.");
                Assert.Equal("Part No.", r.Fields["lblPart_Number"].Text);
                Pick(f, SectionTypeEnum.Header, 300, 55);
                TypeDescriptor.GetProperties(grid.SelectedObject)["BackColor"].SetValue(grid.SelectedObject, Color.Linen);
                Assert.Equal(Color.Linen, r.Sections.Header.BackColor);
                // without wrappers the grid shows the raw objects
                f.UseFieldWrappers = false;
                Pick(f, SectionTypeEnum.Detail, 100);
                Assert.Same(r.Fields["fldPart_Number"], grid.SelectedObject);
                Pick(f, SectionTypeEnum.Header, 300, 55);
                Assert.Same(r.Sections.Header, grid.SelectedObject);
            });
        }

        [Fact]
        public void FontAndFormatItems_ChangeTheSelection_AndUndoRedoStepThroughThem()
        {
            Run(f =>
            {
                C1Report r = f.Designer.Report;
                // Font and format items act on the fields picked here, so the first pick selects
                // fldPart_Number.
                Pick(f, SectionTypeEnum.Detail, 100);
                Field fld = r.Fields["fldPart_Number"];
                Commit(f, "rcbFontName", "DejaVu Sans");
                Assert.Equal("DejaVu Sans", fld.Font.Name);
                Commit(f, "rcbFontSize", "12");
                Assert.Equal(12, fld.Font.Size);
                // Size up from 12 gives 13, and two steps down give 11.
                Click(f, "rbtnFontSizeUp");
                Assert.Equal(13, fld.Font.Size);
                Click(f, "rbtnFontSizeDown");
                Click(f, "rbtnFontSizeDown");
                Assert.Equal(11, fld.Font.Size);
                // Bold, italic and underline toggle: the second click on bold clears it and leaves
                // the other two set.
                Click(f, "rbtnFontBold");
                Click(f, "rbtnFontItalic");
                Click(f, "rbtnFontUnderline");
                Assert.True(fld.Font.Bold && fld.Font.Italic && fld.Font.Underline);
                Click(f, "rbtnFontBold");
                Assert.False(fld.Font.Bold);
                // The picker's colour is set first; the click then applies the picker's current
                // colour to the selection.
                Get<RibbonColorPicker>(f, "rbtnTextColor").Color = Color.Red;
                Click(f, "rbtnTextColor");
                Assert.Equal(Color.Red, fld.ForeColor);
                Get<RibbonColorPicker>(f, "rbtnFillColor").Color = Color.Yellow;
                Click(f, "rbtnFillColor");
                Assert.Equal(Color.Yellow, fld.BackColor);
                Click(f, "rbtnTextAlignCenter");
                Assert.Equal(FieldAlignEnum.CenterTop, fld.Align);
                Click(f, "rbtnTextAlignRight");
                Assert.Equal(FieldAlignEnum.RightTop, fld.Align);
                // with no field selected the fill colour paints the section
                Pick(f, SectionTypeEnum.Header, 300, 55);
                Get<RibbonColorPicker>(f, "rbtnFillColor").Color = Color.LightBlue;
                Click(f, "rbtnFillColor");
                Assert.Equal(Color.LightBlue, r.Sections.Header.BackColor);
                // undo goes back a step at a time, redo forward again
                Click(f, "rbtnUndo");
                // Each undo reverts one action: the first restores the template's white Header,
                // the second moves the field back from right-aligned to centred.
                Assert.Equal(Color.White, r.Sections.Header.BackColor);
                Click(f, "rbtnUndo");
                Assert.Equal(FieldAlignEnum.CenterTop, r.Fields["fldPart_Number"].Align);
                Click(f, "rbtnRedo");
                Assert.Equal(FieldAlignEnum.RightTop, r.Fields["fldPart_Number"].Align);
                Assert.Equal(Color.Yellow, r.Fields["fldPart_Number"].BackColor);
                // After the second redo the history is at its newest step, so the redo item is
                // disabled.
                Click(f, "rbtnRedo");
                Assert.Equal(Color.LightBlue, r.Sections.Header.BackColor);
                Assert.False(Items(f).First(i => i.Name == "rbtnRedo").Enabled);
            });
        }

        [Fact]
        public void FieldClipboard_CutCopyPasteAndDelete_AndDeletingTakesTheFieldsScriptsAlong()
        {
            Run(f =>
            {
                C1Report r = f.Designer.Report;
                r.Sections.Header.OnFormat = "n = 0";  // as a template written by hand: no Detail OnFormat
                // Copy takes the picked fldPart_Number, and paste puts it into the section picked
                // next under a free name, fldPart_Number1, and selects it.
                Pick(f, SectionTypeEnum.Detail, 100);
                Click(f, "rbtnCopyFields");
                Pick(f, SectionTypeEnum.Header, 300, 55);
                Click(f, "rbtnPasteFields");
                Field copy = r.Fields["fldPart_Number1"];
                Assert.Equal(SectionTypeEnum.Header, copy.Section);
                Assert.Equal("Part_Number", copy.Text);
                Assert.Equal(new[] { copy }, f.Designer.SelectedFields);
                // Cut removes the pasted copy from the report, and it can still be pasted into
                // another section afterwards.
                Click(f, "rbtnCutFields");
                Assert.Null(r.Fields["fldPart_Number1"]);
                Pick(f, SectionTypeEnum.PageFooter, 300);
                Click(f, "rbtnPasteFields");
                Assert.Equal(SectionTypeEnum.PageFooter, r.Fields["fldPart_Number1"].Section);
                Click(f, "rbtnDeleteFields");
                Assert.Null(r.Fields["fldPart_Number1"]);
                // fields that added scripts: deleting them removes their scripts
                Click(f, "rbtnRecordPerPage");
                Drag(f, SectionTypeEnum.Detail, 150);
                Click(f, "rbtnDeleteFields");
                Click(f, "rbtnFieldBoundPicture/Complete");
                Drag(f, SectionTypeEnum.Detail, 400);
                Click(f, "rbtnDeleteFields");
                Click(f, "rbtnItemNumber");
                Drag(f, SectionTypeEnum.Detail, 350);
                Click(f, "rbtnDeleteFields");
                Click(f, "rbtnFieldBoundPicture/Pictures");
                Drag(f, SectionTypeEnum.Header, 500);
                Click(f, "rbtnDeleteFields");
                Assert.DoesNotContain("BoundPictureField", r.Sections.Header.OnPrint);
                Assert.DoesNotContain("RecordPerPage1", r.OnOpen ?? "");
                Assert.DoesNotContain("RecordPerPage1", r.Sections.Detail.OnPrint ?? "");
                Assert.DoesNotContain("CompletePicture", r.Sections.Detail.OnPrint ?? "");
                // The Header OnFormat set above and a Detail OnFormat that may be null are joined,
                // so no _cnt may be left in either.
                Assert.DoesNotContain("_cnt", (r.Sections.Header.OnFormat ?? "") + r.Sections.Detail.OnFormat);
                // The ?? chain is null only when all three fields are gone.
                Assert.Null(r.Fields["RecordPerPage1"] ?? r.Fields["CompletePicture"] ?? r.Fields[AppGlobal.ItemLineNumber]);
            });
        }
    

        [Fact]
        public void ReportItems_NewDeleteCopyCutPasteRenameInfoAndColumns()
        {
            Run(f =>
            {
                ReportList list = Get<ReportList>(f, "_reportList");
                // Texts gives the list items' texts in display order.
                Func<string[]> names = () => Texts(list.Items);
                // a new report: the SIF's data source, the five sections, the default style
                Click(f, "rbtnNewReport");
                C1Report n = f.Designer.Report;
                // The default templates hold two reports; the new one is appended after them and
                // selected.
                Assert.Equal(new[] { "Line Item Listing", "Price Report", n.ReportName }, names());
                Assert.Equal(n.ReportName, list.SelectedItem.ToString());
                Assert.Equal(AppDataSource.RecordSource(), n.DataSource.RecordSource);
                Assert.Contains(AppDataSource.sifDataSource, n.DataSource.ConnectionString);
                Assert.True(n.Sections.All(sec => sec.Visible));
                // A new report gets a Detail height of 1200, and the stored default style name is
                // the first non-null entry in StyleList.
                Assert.Equal(1200, n.Sections.Detail.Height);
                Assert.Equal(ReportStyle.StyleList.First(st => st != null).Name, Get<string>(f, "_defaultStyleName"));
                // delete asks first
                Answer(DialogResult.Yes);
                Click(f, "rbtnDeleteReport");
                Assert.Equal(new[] { "Line Item Listing", "Price Report" }, names());
                // copy and paste: a copy under a new name; cut takes it out, paste brings it back
                list.SelectedIndex = 1;
                Click(f, "rbtnCopyReport");
                Click(f, "rbtnPasteReport");
                Assert.Contains("Price Report 1", names());
                Assert.Equal("Price Report 1", f.Designer.Report.ReportName);
                Assert.Equal(f.Designer.Report.Fields.Count, ((ReportItem)list.Items[1])._report.Fields.Count);
                Click(f, "rbtnCutReport");
                Assert.Equal(new[] { "Line Item Listing", "Price Report" }, names());
                Click(f, "rbtnPasteReport");
                Assert.Contains("Price Report 1", names());
                // rename in place: a unique name is taken, a used one refused with its warning
                int i = list.SelectedIndex;
                Raise(list, "OnAfterLabelEdit", new LabelEditEventArgs(i, "Prices"));
                Assert.Equal("Prices", ((ReportItem)list.Items[i])._report.ReportName);
                Assert.Equal("Prices", list.Items[i].Text);
                Answer(DialogResult.OK);
                // A name that differs from an existing one only in letter case is still refused:
                // the event's CancelEdit is set and the old name is kept.
                LabelEditEventArgs used = new LabelEditEventArgs(i, "line item listing");
                Raise(list, "OnAfterLabelEdit", used);
                Assert.Contains("report names must be unique", _shown.Last());
                Assert.True(used.CancelEdit);
                Assert.Equal("Prices", ((ReportItem)list.Items[i])._report.ReportName);
                // report info, applied to all reports when asked
                _answers.Enqueue(d =>
                {
                    All(d).OfType<TextBox>().First().Text = "Project Spec";
                    All(d).OfType<CheckBox>().First().Checked = true;
                    d.DialogResult = DialogResult.OK;
                });
                Answer(DialogResult.Yes);
                Click(f, "rbtnReportInfo");
                Assert.All(list.Items.Cast<ReportItem>(), it => Assert.Equal("Project Spec", it._report.ReportInfo.Title));
                // one or two columns
                Click(f, "rbtnColumns");
                Assert.Equal(2, f.Designer.Report.Layout.Columns);
                Assert.Equal(ColumnLayoutEnum.Across, f.Designer.Report.Layout.ColumnLayout);
                Click(f, "rbtnColumns");
                Assert.Equal(1, f.Designer.Report.Layout.Columns);
                Assert.Equal(ColumnLayoutEnum.Down, f.Designer.Report.Layout.ColumnLayout);
            });
        }

        [Fact]
        public void MovingAFieldOrEditingItsTextWithTheMouse_MarksTheTemplateChanged_AndExitSavesIt()
        {
            Run("3", f =>
            {
                // A press on a Detail field at x + 100 and a release 24 px to the right with no
                // height moves that field, which marks the template changed.
                Drag(f, SectionTypeEnum.Detail, 100, 24, 0);
                Assert.Contains(" * - [", f.Text);
                // Saving clears the changed mark, so the later check shows that the text edit
                // alone sets it again.
                Click(f, "rbtnSave");
                Point p = In(f, SectionTypeEnum.PageHeader, 100, 8);
                // A double click on the page-header label opens FieldEditor; Enter in it commits
                // the typed text to the label.
                Raise(f.Designer, "OnMouseDoubleClick", new MouseEventArgs(MouseButtons.Left, 2, p.X, p.Y, 0));
                f.Designer.FieldEditor.Text = "Part No.";
                Raise(f.Designer.FieldEditor, "OnKeyDown", new KeyEventArgs(Keys.Enter));
                Assert.Contains(" * - [", f.Text);
                // Yes answers the save prompt shown on exit, so the label's new text is written to
                // Standard.xml, which is read once Run has returned.
                Answer(DialogResult.Yes);
                Click(f, "rbtnExit");
            });
            Assert.Contains("Part No.", File.ReadAllText(Path.Combine(_work, "Standard.xml")));
        }

        /// <summary>
        /// Native X11 and XTest calls used to send real pointer events through the X server, so
        /// WinForms receives them as input from the user.
        /// </summary>
        [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(IntPtr name);
        [DllImport("libX11.so.6")] static extern int XFlush(IntPtr display);
        [DllImport("libX11.so.6")] static extern int XCloseDisplay(IntPtr display);
        [DllImport("libXtst.so.6")] static extern int XTestFakeMotionEvent(IntPtr display, int screen, int x, int y, UIntPtr delay);
        [DllImport("libXtst.so.6")] static extern int XTestFakeButtonEvent(IntPtr display, uint button, int press, UIntPtr delay);

        /// <summary>The user's mouse, through the X server's test input: press on one item, move onto the other, release (delays in ms).</summary>
        static void MouseDrag(ListView list, int from, int to)
        {
            // Each point is 5 px right and 3 px down from an item's top-left, converted to screen
            // coordinates for the X server.
            Point a = list.PointToScreen(list.Items[from].Bounds.Location + new Size(5, 3)), b = list.PointToScreen(list.Items[to].Bounds.Location + new Size(5, 3));
            // A zero name opens the display named by the DISPLAY environment variable.
            IntPtr x = XOpenDisplay(IntPtr.Zero);
            XTestFakeMotionEvent(x, -1, a.X, a.Y, UIntPtr.Zero);
            // The button is pressed 100 ms after the first move. The 6 px move 200 ms later starts
            // the drag before the pointer moves onto the target item; the release comes after 500
            // ms more.
            XTestFakeButtonEvent(x, 1, 1, (UIntPtr)100);
            XTestFakeMotionEvent(x, -1, a.X, a.Y + 6, (UIntPtr)200);
            XTestFakeMotionEvent(x, -1, b.X, b.Y, (UIntPtr)300);
            XTestFakeButtonEvent(x, 1, 0, (UIntPtr)500);
            // Flush sends the queued fake events to the server; their delays add up to 1.1 s.
            XFlush(x);
            // Messages are pumped for 2.5 s so the delayed events arrive and the list's drag and
            // drop handling runs before the display is closed.
            for (var t = System.Diagnostics.Stopwatch.StartNew(); t.ElapsedMilliseconds < 2500; Thread.Sleep(10))
                Application.DoEvents();
            XCloseDisplay(x);
        }

        [Fact]
        public void ReportList_DraggingAReportOntoAnother_MovesItThere_AndACopyGetsANameOfItsOwn()
        {
            Run(f =>
            {
                ReportList list = Get<ReportList>(f, "_reportList");
                Func<string[]> names = () => Texts(list.Items);
                // Dragging the second report onto the first moves it to the front and opens it in
                // the designer.
                MouseDrag(list, 1, 0);
                Assert.Equal(new[] { "Price Report", "Line Item Listing" }, names());
                Assert.Equal("Price Report", f.Designer.Report.ReportName);
                // with the list sorted a drag copies
                f.SortReportList = true;
                MouseDrag(list, 1, 0);
                Assert.Equal(new[] { "Line Item Listing", "Price Report", "Price Report 1" }, names());
            });
        }
    }
}
