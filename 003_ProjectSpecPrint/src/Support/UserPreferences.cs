/*
 * Gathers the report designer's grid, undo and subreport settings, the main form's option fields,
 * its property-grid switches and the window's state and bounds into one flat set of properties.
 * The class keeps no copies of the values: each getter reads the live designer, form or
 * window-state object, and each setter writes straight back to it. Reading a property therefore
 * returns what the form holds at that moment, and setting one changes the form at once. Designer
 * settings are reached through the owner's Designer each time, and window values go through a
 * FormState made once for the owner.
 */
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1ReportDesigner;

namespace ProjectSpecPrint
{
	/// <summary>
	/// What AppConfig saves and loads as "preferences": the designer's grid and undo settings,
	/// the options, the property-grid settings and the window's state and bounds. Each is a public
	/// read/write property that reads or writes the main form directly, so AppSettings.SaveObject
	/// and LoadObject persist them.
	/// </summary>
	public class UserPreferences
	{
		/// <summary>
		/// The form behind every property; nothing checks it for null, so a null owner makes the
		/// first property access throw.
		/// </summary>
		readonly MainForm _owner;
		/// <summary>
		/// Made once in the constructor, and shared by WindowState and WindowPosition for the life
		/// of this object.
		/// </summary>
		readonly FormState _window;

		public UserPreferences(MainForm owner)
		{
			_owner = owner;
			_window = new FormState(owner);
		}

		/// <summary>
		/// Read from the owner on each access rather than stored, so grid and undo settings always
		/// reach the designer the form holds now.
		/// </summary>
		C1ReportDesigner Designer
		{
			get { return _owner.Designer; }
		}

		#region designer

		public GridUnitsEnum GridUnits
		{
			get { return Designer.Grid.Units; }
			set { Designer.Grid.Units = value; }
		}

		public double GridSpacing
		{
			get { return Designer.Grid.CustomSpacing; }
			set { Designer.Grid.CustomSpacing = value; }
		}

		public bool ShowGrid
		{
			get { return Designer.Grid.Visible; }
			set { Designer.Grid.Visible = value; }
		}

		public bool SnapToGrid
		{
			get { return Designer.Grid.Snap; }
			set { Designer.Grid.Snap = value; }
		}

		public Color GridColorMajor
		{
			get { return Designer.Grid.ColorMajor; }
			set { Designer.Grid.ColorMajor = value; }
		}

		public Color GridColorMinor
		{
			get { return Designer.Grid.ColorMinor; }
			set { Designer.Grid.ColorMinor = value; }
		}

		public Color FieldEdgeColor
		{
			get { return Designer.ColorFieldEdge; }
			set { Designer.ColorFieldEdge = value; }
		}

		public bool EnableUndo
		{
			get { return Designer.UndoStack.Enabled; }
			set { Designer.UndoStack.Enabled = value; }
		}

		public bool ShowSubreportContent
		{
			get { return Designer.ShowSubreportContent; }
			set { Designer.ShowSubreportContent = value; }
		}

		#endregion

		#region options

		/// <summary>
		/// Kept as a plain int and written back as given, with no check against a range here.
		/// </summary>
		public int DefaultExportFormat
		{
			get { return _owner._defaultExportIndex; }
			set { _owner._defaultExportIndex = value; }
		}

		public bool LoadOnStartup
		{
			get { return _owner._loadOnStartUp; }
			set { _owner._loadOnStartUp = value; }
		}

		public bool EmbedImages
		{
			get { return _owner._embedImages; }
			set { _owner._embedImages = value; }
		}

		public bool AutoSave
		{
			get { return _owner._autoSave; }
			set { _owner._autoSave = value; }
		}

		public bool ShowExportOptions
		{
			get { return _owner._showExportOptions; }
			set { _owner._showExportOptions = value; }
		}

		public bool SortReportList
		{
			get { return _owner.SortReportList; }
			set { _owner.SortReportList = value; }
		}

		public bool SyntaxCheck
		{
			get { return _owner._syntaxCheck; }
			set { _owner._syntaxCheck = value; }
		}

		public bool SyntaxColoring
		{
			get { return _owner._syntaxColoring; }
			set { _owner._syntaxColoring = value; }
		}

		public Font ScriptEditorFont
		{
			get { return _owner._scriptEditorFont; }
			set { _owner._scriptEditorFont = value; }
		}

		#endregion

		#region property grid

		public bool CategorizeProperties
		{
			get { return _owner.CategorizeProperties; }
			set { _owner.CategorizeProperties = value; }
		}

		public bool UseFieldWrappers
		{
			get { return _owner.UseFieldWrappers; }
			set { _owner.UseFieldWrappers = value; }
		}

		#endregion

		#region window

		/// <summary>
		/// A minimized window is saved as Normal, so the program never starts minimized.
		/// </summary>
		public FormWindowState WindowState
		{
			// Maximized and Normal pass through unchanged; only Minimized is mapped, to Normal.
			get { return _window.WindowState == FormWindowState.Minimized ? FormWindowState.Normal : _window.WindowState; }
			// The setter does no mapping, so a Minimized value set from code still reaches the
			// window state.
			set { _window.WindowState = value; }
		}

		public Rectangle WindowPosition
		{
			// The window's bounds as a Rectangle, read and written through the same FormState as
			// WindowState.
			get { return _window.WindowPosition; }
			set { _window.WindowPosition = value; }
		}

		#endregion
	}
}
