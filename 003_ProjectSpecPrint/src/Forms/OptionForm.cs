/*
 * Builds the options dialog in code. An outer two-column table holds a left and a right settings
 * table, and DialogButtons adds OK and Cancel as its last row. The layout helpers add to whichever
 * table _table points at, so the order of the constructor's calls decides where each control
 * lands. Every public property reads or writes its control directly, so a caller sets them before
 * showing the dialog and reads them after OK. Colours live in buttons' BackColor, and the script
 * font lives in a field echoed in the font button's text.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1ReportDesigner;

namespace ProjectSpecPrint.Forms
{
	/// <summary>
	/// The options dialog: one control for each setting AppConfig copies in and out.
	/// </summary>
	public class OptionForm : Form
	{
		// one-based, in the order of MainForm's export filter
		static readonly string[] s_ExportFormats =
		{
			"Paged HTML", "Drill-down HTML", "Plain HTML", "PDF", "Text", "RTF", "RTF labels",
			"Excel", "Excel (OpenXml)", "TIFF", "Paged text", "Metafile"
		};

		/// <summary>
		/// This field is not readonly because the constructor switches it from left to right
		/// partway through; a helper called before it is assigned would meet a null table.
		/// </summary>
		TableLayoutPanel _table;   // the column the layout helpers add to
		readonly ComboBox _gridUnits, _exportFormat;
		readonly NumericUpDown _gridSpacing;
		readonly CheckBox _showGrid, _snapToGrid, _enableUndo, _showSubreportContent, _loadOnStartup, _embedImages,
			_autoSave, _showExportOptions, _categorizeProperties, _sortReportList, _useFieldWrappers, _syntaxCheck, _syntaxColoring;
		readonly Button _colorMajor, _colorMinor, _fieldEdge, _fontButton;
		/// <summary>
		/// Set only through ScriptEditorFont, so the font button's text always matches it.
		/// </summary>
		Font _scriptEditorFont;

		public OptionForm()
		{
			Text = "Options";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			AutoSize = true;
			AutoSizeMode = AutoSizeMode.GrowAndShrink;
			// two columns of settings, the buttons below them
			TableLayoutPanel outer = NewTable();
			// These go into the outer table's two cells in the order they are added: left first,
			// then right.
			TableLayoutPanel left = NewTable(), right = NewTable();
			outer.Controls.Add(left);
			outer.Controls.Add(right);

			_table = left;
			AddHeading("Designer grid");
			_gridUnits = AddRow("Grid units:", new ComboBox());
			_gridUnits.DropDownStyle = ComboBoxStyle.DropDownList;
			// The items are the enum values themselves, so the GridUnits getter can cast
			// SelectedItem back.
			_gridUnits.Items.AddRange(new object[] { GridUnitsEnum.Inches, GridUnitsEnum.Centimeters, GridUnitsEnum.Custom });
			// The handler uses _gridSpacing, which is assigned on the next line; that is safe
			// because the selection first changes when GridUnits is set, after the control exists.
			_gridUnits.SelectedIndexChanged += delegate { _gridSpacing.Enabled = GridUnits == GridUnitsEnum.Custom; };
			_gridSpacing = AddRow("Custom spacing (twips):", new NumericUpDown());
			// 1440 twips is one inch, so custom spacing runs from 1/144 inch to one inch.
			_gridSpacing.Minimum = 10;
			_gridSpacing.Maximum = 1440;
			_showGrid = AddCheck("Show grid");
			_snapToGrid = AddCheck("Snap to grid");
			_colorMajor = AddColor("Major grid color:");
			_colorMinor = AddColor("Minor grid color:");
			_fieldEdge = AddColor("Field edge color:");

			AddHeading("Designer");
			_enableUndo = AddCheck("Enable undo");
			_showSubreportContent = AddCheck("Show subreport content");
			_categorizeProperties = AddCheck("Categorize properties");
			_useFieldWrappers = AddCheck("Use field wrappers in the property grid");
			_sortReportList = AddCheck("Sort the report list");

			_table = right;
			AddHeading("Files");
			_loadOnStartup = AddCheck("Load the last file on startup");
			_embedImages = AddCheck("Embed images in report files");
			_autoSave = AddCheck("Save changes before exporting");
			_exportFormat = AddRow("Default export format:", new ComboBox());
			_exportFormat.DropDownStyle = ComboBoxStyle.DropDownList;
			// The list order must stay aligned with s_ExportFormats, because DefaultExportFormat
			// maps SelectedIndex + 1 to the export filter.
			_exportFormat.Items.AddRange(s_ExportFormats);
			_showExportOptions = AddCheck("Ask for export options");

			AddHeading("Script editor");
			_syntaxCheck = AddCheck("Check syntax");
			_syntaxColoring = AddCheck("Color syntax");
			_fontButton = AddRow("Font:", new Button());
			_fontButton.AutoSize = true;
			_fontButton.Click += delegate
			{
				using (FontDialog dlg = new FontDialog())
				{
					dlg.Font = ScriptEditorFont;
					if (dlg.ShowDialog(this) == DialogResult.OK)
						ScriptEditorFont = dlg.Font;
				}
			};
			// This must come after _fontButton exists, because the setter writes that button's
			// text, here "Courier New, 9pt".
			ScriptEditorFont = new Font("Courier New", 9);
			// Selecting Inches raises SelectedIndexChanged, which disables the custom spacing box.
			GridUnits = GridUnitsEnum.Inches;
			// Selects the first entry, "Paged HTML".
			DefaultExportFormat = 1;

			// Added after both columns, so the buttons become the outer table's last row, spanning
			// both columns.
			DialogButtons.Add(this, outer);
			Controls.Add(outer);
		}

		#region layout helpers

		/// <summary>
		/// With two columns, an AddRow label and control share one row, while headings and check
		/// boxes span both columns and keep later rows aligned.
		/// </summary>
		static TableLayoutPanel NewTable()
		{
			TableLayoutPanel t = new TableLayoutPanel();
			t.ColumnCount = 2;
			t.AutoSize = true;
			t.Padding = new Padding(4);
			t.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			return t;
		}

		void AddHeading(string text)
		{
			Label l = new Label();
			l.Text = text;
			l.AutoSize = true;
			l.Font = new Font(Font, FontStyle.Bold);
			l.Margin = new Padding(3, 8, 3, 3);
			_table.Controls.Add(l);
			_table.SetColumnSpan(l, 2);
		}

		T AddRow<T>(string label, T control) where T : Control
		{
			Label l = new Label();
			l.Text = label;
			l.AutoSize = true;
			l.Anchor = AnchorStyles.Left;
			_table.Controls.Add(l);
			_table.Controls.Add(control);
			return control;
		}

		CheckBox AddCheck(string text)
		{
			CheckBox c = new CheckBox();
			c.Text = text;
			c.AutoSize = true;
			c.Margin = new Padding(12, 3, 3, 3);
			_table.Controls.Add(c);
			_table.SetColumnSpan(c, 2);
			return c;
		}

		// the button's BackColor holds the colour; a click picks another
		Button AddColor(string label)
		{
			Button b = AddRow(label, new Button());
			b.FlatStyle = FlatStyle.Flat;
			// The colour dialog opens at the current colour; cancelling leaves BackColor
			// unchanged.
			b.Click += delegate
			{
				using (ColorDialog dlg = new ColorDialog())
				{
					dlg.Color = b.BackColor;
					if (dlg.ShowDialog(this) == DialogResult.OK)
						b.BackColor = dlg.Color;
				}
			};
			return b;
		}

		#endregion

		#region settings

		public GridUnitsEnum GridUnits
		{
			// With nothing selected, SelectedItem is null and the getter answers Inches.
			get { return _gridUnits.SelectedItem is GridUnitsEnum ? (GridUnitsEnum)_gridUnits.SelectedItem : GridUnitsEnum.Inches; }
			set { _gridUnits.SelectedItem = value; }
		}

		public double GridSpacing
		{
			get { return (double)_gridSpacing.Value; }
			// Clamps into 10..1440; for example, 5 becomes 10 and 2000 becomes 1440.
			set { _gridSpacing.Value = Math.Max(_gridSpacing.Minimum, Math.Min(_gridSpacing.Maximum, (decimal)value)); }
		}

		public bool ShowGrid { get { return _showGrid.Checked; } set { _showGrid.Checked = value; } }
		public bool SnapToGrid { get { return _snapToGrid.Checked; } set { _snapToGrid.Checked = value; } }
		public Color GridColorMajor { get { return _colorMajor.BackColor; } set { _colorMajor.BackColor = value; } }
		public Color GridColorMinor { get { return _colorMinor.BackColor; } set { _colorMinor.BackColor = value; } }
		public Color FieldEdgeColor { get { return _fieldEdge.BackColor; } set { _fieldEdge.BackColor = value; } }
		public bool EnableUndo { get { return _enableUndo.Checked; } set { _enableUndo.Checked = value; } }
		public bool ShowSubreportContent { get { return _showSubreportContent.Checked; } set { _showSubreportContent.Checked = value; } }
		public bool LoadOnStartup { get { return _loadOnStartup.Checked; } set { _loadOnStartup.Checked = value; } }
		public bool EmbedImages { get { return _embedImages.Checked; } set { _embedImages.Checked = value; } }
		public bool AutoSave { get { return _autoSave.Checked; } set { _autoSave.Checked = value; } }
		public bool ShowExportOptions { get { return _showExportOptions.Checked; } set { _showExportOptions.Checked = value; } }
		public bool CategorizeProperties { get { return _categorizeProperties.Checked; } set { _categorizeProperties.Checked = value; } }
		public bool SortReportList { get { return _sortReportList.Checked; } set { _sortReportList.Checked = value; } }
		public bool UseFieldWrappers { get { return _useFieldWrappers.Checked; } set { _useFieldWrappers.Checked = value; } }
		public bool SyntaxCheck { get { return _syntaxCheck.Checked; } set { _syntaxCheck.Checked = value; } }
		public bool SyntaxColoring { get { return _syntaxColoring.Checked; } set { _syntaxColoring.Checked = value; } }

		/// <summary>
		/// One-based index into the export file filter, as MainForm's _defaultExportIndex.
		/// </summary>
		public int DefaultExportFormat
		{
			// With no selection, SelectedIndex is -1, so this answers 0.
			get { return _exportFormat.SelectedIndex + 1; }
			// Clamps into the list: 0 or less selects index 0, and 20 gives min(12, 20) - 1, which
			// is index 11, "Metafile".
			set { _exportFormat.SelectedIndex = Math.Max(0, Math.Min(s_ExportFormats.Length, value) - 1); }
		}

		public Font ScriptEditorFont
		{
			get { return _scriptEditorFont; }
			set
			{
				// A null font is ignored, keeping both the previous font and the button's text.
				if (value == null)
					return;
				_scriptEditorFont = value;
				_fontButton.Text = string.Format("{0}, {1}pt", value.Name, value.SizeInPoints);
			}
		}

		#endregion
	}
}
