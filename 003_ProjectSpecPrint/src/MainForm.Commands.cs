/*
 * Implements the ribbon and list commands of the report designer form. Each handler works on the
 * shared designer (_designer), its selected fields or section, the report list (_reportList) and
 * the preview (_preview). Most editing commands first save a state on the designer's undo stack,
 * then change the fields and call SetDirty or set _dirty and UpdateUI. Deleting fields also
 * removes script fragments tied to those fields from section and report event scripts. Export
 * picks a format from the file extension and the filter index, finds a registered export provider
 * and restores the report definition afterwards. The list handlers manage selecting, renaming and
 * dragging reports, dropped files and fields.
 */
using System;
using System.IO;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Ribbon;
using C1.Win.C1Command;
using C1.C1Report;
using ProjectSpecPrint.Forms;
using ProjectSpecPrint.Util;
using C1.Win.C1Preview;
using C1.C1Preview.Export;
using System.Drawing.Drawing2D;
using C1.Win.C1Preview.RenderEngine;
using System.Drawing.Text;
using System.Globalization;
using C1.Win.C1Input;

namespace ProjectSpecPrint
{
	/// <summary>
	/// Summary description for MainForm.
	/// </summary>
	public partial class MainForm : C1.Win.C1Ribbon.C1RibbonForm
	{
		#region Item/tool processing event handlers

		# region Home Ribbon

		/// <summary>
		/// Removes the selected fields together with the script text tied to them: picture
		/// fragments in section OnPrint, item line number fragments in header and detail OnFormat,
		/// counter resets in the report OnOpen and counter increments in detail OnPrint. All script
		/// edits run before ClipboardHandler.Delete, while the loops can still read the fields from
		/// SelectedFields.
		/// </summary>
		private void DoDeleteFields()
		{
			// The undo state is saved first, so undo brings back the fields with their scripts.
			_designer.UndoStack.SaveState();
			string scr;
			foreach (Field f in this._designer.SelectedFields)
			{
				// A picture's fragment is in the OnPrint of the section the field was placed in.
				// String.Replace removes every occurrence, so a fragment that appears more than
				// once is cleared in one pass.
				Section sec = _designer.Report.Sections[f.Section];
				// Only fields named _Complete or _BoundPictureField carry a fragment: _Complete
				// maps to script_Complete and the bound picture field maps to script_Image.
				if (sec.OnPrint != null && (f.Name == _Complete || f.Name == _BoundPictureField))
					sec.OnPrint = sec.OnPrint.Replace(f.Name == _Complete ? script_Complete : script_Image, "");
			}
			
			//Set OnFormat Header//
			string scrH = _designer.Report.Sections.Header.OnFormat ?? "";
			// Null scripts become empty strings so IndexOf and Replace can run on them. Both
			// section scripts are written back only when at least one of the two item-number
			// fragments is found.
			string scrD = _designer.Report.Sections.Detail.OnFormat ?? "";
			if (scrH.Length > 0 || scrD.Length > 0)
			{
				int idxD = scrD.IndexOf(script_Item_Detail_OnFormat, 0);
				
				if (scrH.IndexOf(script_Item_Header_OnFormat, 0) >= 0 || idxD >= 0)
				{
					foreach (Field f in this._designer.SelectedFields)
					{
						// Only the item line number field owns these fragments. Both are removed
						// together even if only one was found, because Replace on a missing
						// fragment leaves the string as it is.
						if (f.Name == (ProjectSpecPrint.Util.AppGlobal.ItemLineNumber))
						{
							scrH = scrH.Replace(script_Item_Header_OnFormat, "");
							scrD = scrD.Replace(script_Item_Detail_OnFormat, "");
						}
							
					}
					_designer.Report.Sections.Detail.OnFormat = scrD;
					_designer.Report.Sections.Header.OnFormat = scrH;
				}
			}

			string scriptVariable = "";
			//Set OnOpen//
			scr = _designer.Report.OnOpen;
			if(scr != null)
			{
				foreach (Field f in this._designer.SelectedFields)
				{
					// A counter reset is the field Text followed by ".Value = 0 ". For example, a
					// field whose Text is Cnt gives "Cnt.Value = 0 ", and the match must be exact,
					// trailing space included.
					scriptVariable = f.Text + ".Value = 0 ";
					
					if (scr.Contains(scriptVariable))
					{
						scr = scr.Replace(scriptVariable, "");
					}
				}
			}
			// When OnOpen was null, this assigns null back and leaves it unchanged.
			_designer.Report.OnOpen = scr;

			if (scr != null)
			{
				foreach (Field f in this._designer.SelectedFields)
				{
					scriptVariable = f.Text + ".Value = 0 ";

					if (scr.Contains(scriptVariable))
					{
						scr = scr.Replace(scriptVariable, "");
					}
				}
			}

			//Set OnPrint Detail//
			scr = _designer.Report.Sections.Detail.OnPrint;
			if (scr != null)
			{
				foreach (Field f in this._designer.SelectedFields)
				{
					// An increment for Cnt is matched as "Cnt.Value = Cnt.Value  + 1 ", with two
					// spaces before the plus sign. Text written with any other spacing is not
					// removed.
					scriptVariable = f.Text + ".Value = " + f.Text + ".Value  + 1 ";

					if (scr.Contains(scriptVariable))
					{
						scr = scr.Replace(scriptVariable, "");
					}
				}
			}
			_designer.Report.Sections.Detail.OnPrint = scr;

			_dirty = true;
			// The fields leave the report only after every script has been cleaned.
			_designer.ClipboardHandler.Delete();

			_reportList.UpdateIcons();

			// Clears the flag that lbField_MouseDown sets when a field drag starts.
			_DragDetailField = false;
			UpdateUI();
		}

			

		private void DoDeleteReport()
		{
			DeleteReport();
		}

		private void DoPasteReport()
		{
			// Reads the system clipboard and lets PasteDataObject add the report data it holds.
			PasteDataObject(Clipboard.GetDataObject());
		}

		private void DoPasteFields()
		{
			// The undo state is saved before the paste, so undo removes the pasted fields.
			_designer.UndoStack.SaveState();
			
			_dirty = true;
			_designer.ClipboardHandler.Paste();
			_reportList.UpdateIcons();
			UpdateUI();
		}
		

		private void DoCopyReport()
		{
			// With no report selected, nothing is copied and the clipboard keeps its contents.
			if (_reportList.SelectedItem == null)
				return;

			Clipboard.SetDataObject(BuildDataObject());

			UpdateUI();
		}

		private void DoCopyFields()
		{
			_designer.ClipboardHandler.Copy();
			UpdateUI();
		}

		private void DoCutReport()
		{
			if (_reportList.SelectedItem != null)
			{
				// The data object is built while the report is still selected, before
				// DeleteReport(true) removes it from the list.
				Clipboard.SetDataObject(BuildDataObject());
				DeleteReport(true);
			}
		}

		private void DoCutFields()
		{
			// The undo state is saved before the cut, so undo restores the removed fields.
			_designer.UndoStack.SaveState();						

			_dirty = true;

			_designer.ClipboardHandler.Cut();
			_reportList.UpdateIcons();
			UpdateUI();
		}

		#endregion

		#region File Ribbon

		private void DoNew()
		{
			NewFile();
		}

		private void DoClose()
		{
			NewFile();
		}

		private bool NewFile()
		{
			return NewFile(false);
		}

		/// <summary>
		/// Returns false and changes nothing when the user declines to discard changes; quiet skips
		/// that question. Otherwise it clears every field list, the report list, the designer
		/// report, the template file name and the preview document, returns to design mode and
		/// returns true.
		/// </summary>
		private bool NewFile(bool quiet)
		{
			if (!quiet && !DiscardChangesOK())
				return false;

			// clear field lists
			lstDetailPart.Items.Clear();
			lstDetailShipping.Items.Clear();
			lstDetailOptions.Items.Clear();
			lstDetailTagging.Items.Clear();
			lstDetailSpecial.Items.Clear();
			lstDetailMiscellaneous.Items.Clear();

			lstProjectInfo.Items.Clear();
			lstSalesInfo.Items.Clear();
			lstPurchaseOrder.Items.Clear();
			lstShippingInfo.Items.Clear();
			lstDates.Items.Clear();
			lstPurchaseInfo.Items.Clear();
			lstAdditionalCharge.Items.Clear();

			lstPriceList.Items.Clear();
			lstZone.Items.Clear();
			lstMargin.Items.Clear();
			lstCustomerSell.Items.Clear();
			lstDealerPurchase.Items.Clear();

			lstTotalPrice.Items.Clear();
			lstTotalPercentage.Items.Clear();
			lstTotalOption.Items.Clear();
			lstTotalMiscellaneous.Items.Clear();

			// clear reports
			_reportList.Items.Clear();
			_designer.Report = null;
			TemplateFileName = string.Empty;
			_dirty = false;
			_preview.Document = null;
			ReportDesignMode = true;

			ShowStatus("Ready");
			UpdateUI();
			return true;
		}

		private void DoOpen()
		{
			OpenFile();
		}

		private void DoPreviewPrint()
		{
			//Print Page Button Function
			_preview.Print();
		}

		#endregion

		# region Page Ribbon

		/// <summary>
		/// Applies the combo box text as the font name only when it equals the name of an installed
		/// font family, compared case-sensitively. If no family matches, nothing changes and
		/// control falls through to UpdateUIFont(true).
		/// </summary>
		private void DoSetFontName()
		{
			Field[] fl = _designer.SelectedFields;

			if (fl == null || fl.Length == 0)
				return;

			string fontName = rcbFontName.Text;

			using (InstalledFontCollection installedFonts = new InstalledFontCollection())
			{
				foreach (FontFamily ff in installedFonts.Families)
				{
					if (ff.Name == fontName)
					{
						// The undo state is saved once, before any field changes, so a single undo
						// reverts the whole selection.
						_designer.UndoStack.SaveState();
						foreach (C1.C1Report.Field f in fl)
							f.Font.Name = fontName;

						SetDirty();
						return;
					}				
				}
			}

			UpdateUIFont(true);
		}

		private void DoColumns()
		{
			// do2Columns chooses between two columns laid out across and one column laid out down.
			// The designer is then refreshed to show the new layout.
			if (do2Columns)
			{
				_designer.Report.Layout.ColumnLayout = ColumnLayoutEnum.Across;
				_designer.Report.Layout.Columns = 2;
			}
			else
			{
				_designer.Report.Layout.ColumnLayout = ColumnLayoutEnum.Down;
				_designer.Report.Layout.Columns = 1;
			}
			_designer.Refresh();
		}

		private void DoSetPageNo()
		{
			int pageNo;
			// The box holds a 1-based page number and StartPageIdx is 0-based, so typing 3 gives
			// index 2. Text that is not a number is ignored.
			if (Int32.TryParse(this.rebPageNo.Text, out pageNo))
			{
				_preview.StartPageIdx = pageNo - 1;//Custom Function
			}
		}

		#endregion

		#region Home2 Ribbon
		private void DoSetFontSize()
		{
			Field[] fl = _designer.SelectedFields;
			if (fl == null || fl.Length == 0)
				return;

			float size;
			// Tries the current culture first and falls back to the invariant culture when that
			// parse fails. Text neither parse accepts changes no field and leads to
			// UpdateUIFont(true).
			if (Single.TryParse(this.rcbFontSize.Text, out size)
				|| Single.TryParse(this.rcbFontSize.Text, NumberStyles.Any, CultureInfo.InvariantCulture, out size))
			{
				_designer.UndoStack.SaveState();
				foreach (Field f in fl)
					f.Font.Size = size;

				SetDirty();
				return;
			}

			UpdateUIFont(true);
		}

		private void DoPreviewTool(RibbonItem item)
		{
			// The hand and text-selection buttons switch the preview mouse mode. The find button
			// shows the find panel and moves focus into the preview tool strip.
			if (item == rbtnHandTool)
				this._preview.MouseMode = MouseModeEnum.Pan;

			else if (item == rbtnTextSelectTool)
				this._preview.MouseMode = MouseModeEnum.TextSelection;

			else if (item == rbtnPreviewFind)
			{
				dtpPreviewFind.Show();
				this.ActiveControl = this.ptspMain.Controls[0].Controls[2];
				UpdateUIPreviewTools(true);
			}	
		}

		private void DoShowPropertyGrid()
		{
			dtpProperties.Show();
			this.ActiveControl = _propGrid;
			UpdateUITools(true);
		}

		/// <summary>
		/// Each button saves one undo state and then changes every selected field. SetDirty runs
		/// after the branches, even when the item matches none of them.
		/// </summary>
		private void DoFontStyle(RibbonItem item)
		{
			Field[] fl = _designer.SelectedFields;
			if (fl == null || fl.Length == 0)
				return;

			if (item == rbtnFontSizeDown)
			{
				this._designer.UndoStack.SaveState();
				foreach (Field f in fl)
				{
					// Sizes above 1 drop by one point, so 12 becomes 11 and 1.5 becomes 0.5, while
					// a size of 1 stays the same.
					if (f.Font.Size > 1)
						f.Font.Size--;
				}
			}
			else if (item == rbtnFontSizeUp)
			{
				this._designer.UndoStack.SaveState();
				foreach (Field f in fl)
					f.Font.Size++;
			}
			else if (item == rbtnFontBold)
			{
				this._designer.UndoStack.SaveState();
				// Bold, italic and underline are toggled per field. In a mixed selection, bold
				// fields become regular and regular fields become bold.
				foreach (Field f in fl)
					f.Font.Bold = !f.Font.Bold;
			}
			else if (item == rbtnFontItalic)
			{
				this._designer.UndoStack.SaveState();
				foreach (Field f in fl)
					f.Font.Italic = !f.Font.Italic;
			}
			else if (item == rbtnFontUnderline)
			{
				this._designer.UndoStack.SaveState();
				foreach (Field f in fl)
					f.Font.Underline = !f.Font.Underline;
			}
			else if (item == rbtnTextColor)
			{
				this._designer.UndoStack.SaveState();
				foreach (Field f in fl)
					f.ForeColor = rbtnTextColor.Color;
			}
			else if (item == rbtnFillColor)
			{
				this._designer.UndoStack.SaveState();
				foreach (Field f in fl)
					f.BackColor = rbtnFillColor.Color;
			}

			SetDirty();
		}
		#endregion

		#region Preview

		/// <summary>
		/// Rebuilds the Previous View menu from the history entries before the current one, newest
		/// first, with at most cMaxHistoryMenuSize items. For example, current index 5 with a cap
		/// of 3 lists entries 4, 3 and 2. Each button's Tag keeps its history item.
		/// </summary>
		private void DoPreviousViewDropDown()
		{
			this.rbtnPreviousView.Items.Clear();
			for (int entryIndex = this._preview.CurrentHistoryEntryIndex - 1, cCount = 0; entryIndex >= 0 && cCount < cMaxHistoryMenuSize; entryIndex--, cCount++)
			{
				ViewHistoryItem h = this._preview.ViewHistory[entryIndex];
				RibbonButton rb = new RibbonButton(h.Caption);
				rb.Tag = h;
				this.rbtnPreviousView.Items.Add(rb);
			}
		}

		/// <summary>
		/// Lists the entries after the current one in forward order, stopping at the end of
		/// ViewHistory or at the cap, whichever comes first.
		/// </summary>
		private void DoNextViewDropDown()
		{
			this.rbtnNextView.Items.Clear();
			for (int entryIndex = this._preview.CurrentHistoryEntryIndex + 1, cCount = 0; entryIndex < this._preview.ViewHistory.Count && cCount < cMaxHistoryMenuSize; entryIndex++, cCount++)
			{
				ViewHistoryItem h = this._preview.ViewHistory[entryIndex];
				RibbonButton rb = new RibbonButton(h.Caption);
				rb.Tag = h;
				this.rbtnNextView.Items.Add(rb);
			}			
		}
		#endregion
	
		# region update functions UI

		/// <summary>
		/// When fields are selected, the fill color goes to them through DoFontStyle. Only when no
		/// field is selected does it color the selected section.
		/// </summary>
		private void DoSetBackColor()
		{
			Field[] fl = _designer.SelectedFields;
			if (fl != null && fl.Length > 0)
			{
				DoFontStyle(rbtnFillColor);
				return;
			}

			Section sec = _designer.SelectedSection;
			if (sec != null)
			{
				this._designer.UndoStack.SaveState();
				sec.BackColor = rbtnFillColor.Color;
				SetDirty();
			}

		}
		
		#endregion
		
		#region Create Ribbon
		/// <summary>
		/// Arms the designer's create mode through CreateFieldInfo, with _createInfo holding the
		/// extra data for the new field. The arrow button cancels create mode by clearing both. A
		/// cancelled dialog leaves create mode as it was.
		/// </summary>
		private void DoCreateField(RibbonItem item)
		{
			if (item == rbtnFieldArrow)
			{
				_designer.CreateFieldInfo = null;
				_createInfo = null;
				return;
			}

			// Checked before the specific buttons, so any button inside a RibbonMenu is handled
			// here: the menu is stored as the create info and the button text as the data.
			if (item.Parent is RibbonMenu)
			{
				_designer.CreateFieldInfo = item.Parent;
				_createInfo = ((RibbonButton)item).Text;
				return;
			}

			// picture
			if (item == rbtnFieldUnboundPicture)
			{
				using (OpenFileDialog dlg = new OpenFileDialog())
				{
					dlg.DereferenceLinks = true;
					dlg.Filter = "All Image Files|*.bmp;*.png;*.gif;*.jpg;*.dib;*.ico;*.cur;*.wmf;*.emf|Bitmaps (*.bmp;*.dib)|*.bmp;*.dib|Icons & Cursors (*.ico;*.cur)|*.ico;*.cur|Web Images (*.gif;*.jpg;*.png)|*.gif;*.jpg;*.png|Metafiles (*.wmf;*.emf)|*.wmf;*.emf|All Files (*.*)|*.*";
					dlg.FileName = "*.bmp;*.dib;*.ico;*.cur;*.gif;*.jpg;*.wmf;*.emf;*.png";
					dlg.FilterIndex = 0;
					if (dlg.ShowDialog() == DialogResult.OK)
					{
						// The chosen image path becomes the data, and the unbound picture button
						// arms creation.
						_createInfo = dlg.FileName;
						_designer.CreateFieldInfo = rbtnFieldUnboundPicture;
					}
				}
				return;
			}
			// calculated
			else if (item == rbtnFieldCalculated)
			{
				using (ScriptEditorForm dlg = new ScriptEditorForm(_designer.Report, true, true))
				{
					if (dlg.ShowDialog() == DialogResult.OK)
					{
						_createInfo = dlg.Expression;
						// A null or empty expression leaves CreateFieldInfo unchanged, so nothing
						// is created.
						if (_createInfo != null && _createInfo.Length > 0)
							_designer.CreateFieldInfo = rbtnFieldCalculated;
					}
				}

			}
			else if (item == rbtnFieldBarCode1)
			{
				using (ScriptEditorForm dlg = new ScriptEditorForm(_designer.Report, true, false))
				{
					if (dlg.ShowDialog() == DialogResult.OK)
					{
						_createInfo = dlg.Expression;
						if (_createInfo != null && _createInfo.Length > 0)
							_designer.CreateFieldInfo = rbtnFieldBarCode1;
					}
				}
			}
			else if (item == rbtnFieldLabel || item == rbtnFieldLine || item == rbtnFieldRectangle || item == rbtnFieldPageBreak || item == rbtnFieldGradient || item == rbtnItemNumber || item == rbtnRecordPerPage)
			{
				_designer.CreateFieldInfo = item;
				return;
			}
			else if (item.Tag is Field)
			{
				_designer.CreateFieldInfo = item;
				return;
			}
		}
		#endregion

		#region Renderer

		/// <summary>
		/// Keeps each field's vertical alignment and replaces only the horizontal part. GetAlign
		/// splits the current Align, and s_TextAlignMatrix is indexed first by the vertical value,
		/// then by column 0 for left, 1 for center, 2 for right and 3 for justify.
		/// </summary>
		private void DoTextAlign(RibbonItem item)
		{
			Field[] fl = _designer.SelectedFields;
			if (fl == null || fl.Length == 0)
				return;

			_designer.UndoStack.SaveState();
			foreach (Field f in fl)
			{
				TextHorzAlign h;
				TextVertAlign v;
				GetAlign(f.Align, out h, out v);

				if (item == rbtnTextAlignLeft)
					f.Align = s_TextAlignMatrix[(int)v][0];
				else if (item == rbtnTextAlignCenter)
					f.Align = s_TextAlignMatrix[(int)v][1];
				else if (item == rbtnTextAlignRight)
					f.Align = s_TextAlignMatrix[(int)v][2];
				else if (item == rbtnTextAlignJustify)
					f.Align = s_TextAlignMatrix[(int)v][3];
			}

			SetDirty();
		}
		#endregion

		#region File Manipulation

		private void DoSave()
		{
			SaveFile(false);
		}

		private void DoSaveAs()
		{
			SaveFile(true);
		}

		private void DoImport()
		{
		}

		private void DoExport()
		{
		}

		/// <summary>
		/// Edits the selected report's info in a dialog. On OK the result is cloned into that
		/// report. With ApplyToAll set, more than one report in the list and a confirmed prompt,
		/// every report gets its own clone.
		/// </summary>
		private void DoReportInfo()
		{
			ReportItem it = _reportList.SelectedItem;
			if (it == null || it._report == null)
				return;

			using (ReportInfoForm dlg = new ReportInfoForm())
			{
				if (dlg.ShowDialog(it._report) == DialogResult.OK)
				{
					it._report.ReportInfo = dlg.ReportInfo.Clone();
					if (dlg.ApplyToAll && _reportList.Items.Count > 1)
					{
						 if (Ask("Are you sure you want to apply this information to all reports?") == DialogResult.Yes)
							foreach (ReportItem item in _reportList.Items)
								item._report.ReportInfo = dlg.ReportInfo.Clone();
					}
					_designer.CreateFieldInfo = null;
					SetDirty();
				}
			}
		}
		#endregion

		#region Designer

		/// <summary>
		/// When the in-place field editor is a focused TextBox, undo acts only on its text.
		/// Otherwise the designer's undo stack reverts the last saved state.
		/// </summary>
		private void DoUndo()
		{
			TextBox tb = _designer.FieldEditor as TextBox;
			if (tb != null && tb.Focused)
				tb.Undo();
			else
				_designer.UndoStack.Undo();
		}

		private void DoRedo()
		{
			_designer.UndoStack.Redo();
		}
		#endregion
		
		#region Ribbon Exit

		private void DoExit()
		{
			// closing asks to save the changes (MainForm_FormClosing)
			Close();
		}

		private void DoSaveAndExit()
		{
			// Saves the template file before the form closes.
			SaveTempFile(true);
			Close();
		}

		private void DoCancelAndExit()
		{
			// Deletes the template file instead of saving, then closes.
			SaveTempFile(false);
			Close();
		}

		#endregion

		private void DoAbout()
		{
			using (AboutForm dlg = new AboutForm())
				dlg.ShowDialog();
		}

		private void ExportReport()
		{
			ExportReport(_defaultExportIndex);
		}

		/// <summary>
		/// Uses the first registered export provider whose C1ReportFileFormat matches. With no
		/// match nothing is written and no message appears. Errors are shown as a warning and not
		/// thrown.
		/// </summary>
		private void ExportReport(string fileName, FileFormatEnum fileFormat)
		{
			Cursor = Cursors.WaitCursor;
			ShowStatus(string.Format("Exporting '{0}' to '{1}'...", _designer.Report.ReportName, fileName));

			// Exporting may rewrite ReportDefinition, so the definition is restored afterwards,
			// also when the export fails, to keep the designed report unchanged.
			string oldDef = _designer.Report.ReportDefinition;
			try
			{
				ExportProvider provider = null;
				foreach (ExportProvider p in ExportProviders.RegisteredProviders)
				{
					if (p.C1ReportFileFormat == fileFormat)
					{
						provider = p;
						break;
					}
				}
				if (provider != null)
				{
					Exporter exp = provider.NewExporter();
					exp.Document = _designer.Report;
					exp.ShowOptions = this._showExportOptions;
					exp.Export(fileName);
				}
			}
			catch (Exception ex)
			{
				ProjectSpecPrint.Util.AppUtils.Warn(string.Format("Failed to export '{0}' because of the following error:\r\n{1}", fileName, ex.Message), "ProjectSpec Print");
			}
			finally
			{
				if (_designer.Report.ReportDefinition != oldDef)
					_designer.Report.ReportDefinition = oldDef;
				ShowStatus("Ready");
			}
			// Placed after the finally, so the cursor is reset both after success and after a
			// caught failure.
			Cursor = Cursors.Default;
		}

		/// <summary>
		/// The button Tag must be a comma-separated string of exactly three parts, the third being
		/// the filter index. For example, "a,b,4" opens the export dialog on filter 4; any other
		/// shape does nothing.
		/// </summary>
		private void DoPreviewExport(RibbonItem item)
		{
			// get export parameters
			string s = item.Tag as string;
			if (s == null)
				return;
			var args = s.Split(',');
			if (args.Length != 3)
				return;
			int filterIndex;
			if (Int32.TryParse(args[2], out filterIndex))
				ExportReport(filterIndex);
		}

		/// <summary>
		/// Shows the save dialog starting at filterIndex with sifName as the file name. It
		/// remembers the chosen filter for the next export and saves first when there are unsaved
		/// changes and auto-save is on.
		/// </summary>
		private void ExportReport(int filterIndex)
		{
			if (_designer.Report == null)
				return;

			using (SaveFileDialog dlg = new SaveFileDialog())
			{
				dlg.DereferenceLinks = true;
				dlg.Title = "Export Report to File";
				dlg.FileName = sifName;
				dlg.Filter = _exportFilter;
				dlg.FilterIndex = filterIndex;
				if (dlg.ShowDialog() == DialogResult.OK)
				{
					// remember index used for next export
					_defaultExportIndex = dlg.FilterIndex;
					if (_dirty && _autoSave)
						SaveFile(false);
					// kludge: validate extensions to work with default with .c1rdx
					string ext = Path.GetExtension(dlg.FileName).ToLower();
					// The extension gives a first guess at the format, and unknown extensions stay
					// HTML.
					FileFormatEnum format = FileFormatEnum.HTML;
					if (ext == ".pdf")
						format = FileFormatEnum.PDF;
					else if(ext == ".rtf")
						format = FileFormatEnum.RTF;
					else if(ext == ".xls")
						format = FileFormatEnum.Excel;
					else if(ext == ".xlsx")
						format = FileFormatEnum.OpenXml;
					else if(ext == ".tif")
						format = FileFormatEnum.TIFF;
					else if(ext == ".txt")
						format = FileFormatEnum.TextPaged;
					else if(ext == ".zip")
						format = FileFormatEnum.CompressedMetafile;

					// For HTML, PDF, RTF and paged text, the 1-based filter index decides instead.
					// For example, "a.htm" with filter 2 exports HTMLDrillDown, and "a.pdf" with
					// filter 6 exports RTF. Indexes outside 1 to 12 keep the extension's guess,
					// and the xls, xlsx, tif and zip formats ignore the filter.
					if (format == FileFormatEnum.HTML ||
						format == FileFormatEnum.PDF ||
						format == FileFormatEnum.RTF ||
						format == FileFormatEnum.TextPaged)
					{
						switch (dlg.FilterIndex)
						{
							case 1: 
								format = FileFormatEnum.HTMLPaged;
								break;
							case 2: 
								format = FileFormatEnum.HTMLDrillDown; 
								break;
							case 3: 
								format = FileFormatEnum.HTML; 
								break;
							case 4: 
								format = FileFormatEnum.PDF; 
								break;
							case 5: 
								format = FileFormatEnum.Text; 
								break;
							case 6: 
								format = FileFormatEnum.RTF; 
								break;
							case 7: 
								format = FileFormatEnum.RTFLabels; 
								break;
							case 8: 
								format = FileFormatEnum.Excel; 
								break;
							case 9: 
								format = FileFormatEnum.OpenXml; 
								break;
							case 10: 
								format = FileFormatEnum.TIFF; 
								break;
							case 11: 
								format = FileFormatEnum.TextPaged; 
								break;
							case 12: 
								format = FileFormatEnum.Metafile; 
								break;
						}
					}
					ExportReport(dlg.FileName, format);
				}
			}
		}

		#region Misc

		private void DoOptions()
		{
			_appConfig.ShowDialog();
			UpdateUI();
		}

		private void DoClosePrintPreview()
		{
			this.ReportDesignMode = true;
		}

		private void DoPreview()
		{
			this.ReportDesignMode = false;
		}

		private void DoErrorToClipboard()
		{
			// Copies the render error button's tooltip text to the clipboard.
			Clipboard.SetText(((RibbonItem)rbtnRenderError).ToolTip);
		}

		private void DoHelpContents()
		{
			try
			{
				Help.ShowHelp(this, "ProjectSpec_help.chm", HelpNavigator.TopicId, "50");
			}
			catch (Exception ex)
			{
				// Failing to open the help file shows a warning instead of throwing.
				ProjectSpecPrint.Util.AppUtils.Warn(string.Format("Can't show online help:\r\n{0}", ex.Message), "ProjectSpec Print");
			}
		}

		#endregion

		#endregion
		#region simple reportlist events

		private void SaveTempFile(bool save)
		{
			// With save set, the report is saved to the current file through SaveFile(false).
			// Otherwise TemplateFileName is deleted if it exists.
			if (save)
				this.SaveFile(false);
			else
			{
				if (File.Exists(this.TemplateFileName))
					File.Delete(this.TemplateFileName);
			}
		}

		/// <summary>
		/// Leaves create mode, returns to design and stores the selected item's text in
		/// _recentReport. It refreshes the field lists for the new report, clears the old report's
		/// Site and then puts the new report in the designer. With no selection the designer gets
		/// null.
		/// </summary>
		private void _reportList_SelectedIndexChanged(object sender, EventArgs e)
		{
			_designer.CreateFieldInfo = null;
			ReportDesignMode = true;

			C1.C1Report.C1Report rpt = 
						(_reportList.SelectedItem != null) ? _reportList.SelectedItem._report : null;

			if (_reportList.SelectedItem != null)
				_recentReport = _reportList.SelectedItem.ToString();
			UpdateFields(rpt);

			if (_designer.Report != null)
				_designer.Report.Site = null;
			// set current report
			_designer.Report = rpt;
		}
		
		private void _reportList_DoubleClick(object sender, EventArgs e)
		{
		}
		
		private void _reportList_AfterLabelEdit(object sender, LabelEditEventArgs e)
		{
			// validate name
			string newName = (e.Label == null) ? string.Empty : e.Label.Trim();
			ReportItem item = _reportList.Items[e.Item] as ReportItem;
			if (!IsUniqueName(item._report, newName))
			{
				if (newName.Length > 0)
					ProjectSpecPrint.Util.AppUtils.Warn("Sorry, report names must be unique. Please choose a different name.", "ProjectSpec Print");
				e.CancelEdit = true;
				return;
			}

			// set report name
			(_reportList.Items[e.Item] as ReportItem)._report.ReportName = newName;

			// update grid
			_propGrid.Refresh();
			_dirty = true;
			UpdateUI();

			// update report list
			UpdateReportList();
		}
		
		private void _reportList_DragDrop(object sender, DragEventArgs e)
		{
			// open dragged file
			if (e.Effect == DragDropEffects.Copy)
			{
				string[] s = e.Data.GetData("FileDrop") as string[];
				if (s != null && s.Length > 0)
				{
					OpenFile(s[0]);
					return;
				}
			}

			// drag a report within the list
			if (GetReportDataPresent(e.Data))
				PasteDataObject(e.Data, _dragSource && e.Effect == DragDropEffects.Move);
		}

		private void _reportList_DragOver(object sender, DragEventArgs e)
		{
			// accept file drops from explorer
			if ((e.AllowedEffect & DragDropEffects.Copy) != 0)
			{
				string[] s = e.Data.GetData("FileDrop") as string[];
				// Accepts a copy only for exactly one file whose extension contains an x, such as
				// ".xml" or ".c1rdx".
				if (s != null && s.Length == 1 && (Path.GetExtension(s[0]).ToLower()).IndexOf('x') > -1)
				{
					e.Effect = DragDropEffects.Copy;
					return;
				}
			}

			// drag a report within the list
			if (GetReportDataPresent(e.Data))
			{
				// copy with Control, move without Control
				// (if moving inside the same list, copy with or without Control)
				e.Effect = ((ModifierKeys & Keys.Control) != 0) ? DragDropEffects.Copy : DragDropEffects.Move;
				if (_dragSource && SortReportList)
					e.Effect = DragDropEffects.Copy;
			}
		}

		private void _reportList_MouseDown(object sender, MouseEventArgs e)
		{
			// record index to prevent unnecessary DoDragDrop calls
			if (e.Button == MouseButtons.Left)
			{
				// The drag only starts if the same item is still selected on MouseMove.
				// The item under the mouse: Mono raises MouseDown before the list selects it.
				ListViewItem downItem = _reportList.GetItemAt(e.X, e.Y);
				_downIndex = (downItem != null) ? downItem.Index : -1;
				_downPoint = new Point(e.X, e.Y);
			}
		}

		private void _reportList_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// want to drag selected item
			if ((Control.MouseButtons & MouseButtons.Left) != 0 && _downIndex > -1 && _downIndex == _reportList.SelectedIndex)
			{
				// and item has moved a bit from its original position (so the user doesn't need to be perfect when clicking)
				if (Math.Abs(_downPoint.X - e.X) > 3 || Math.Abs(_downPoint.Y - e.Y) > 3)
				{
					// start drag operation
					ReportItem selectedItem = _reportList.SelectedItem;
					// _dragSource is true only while DoDragDrop runs, so DragOver and DragDrop can
					// tell a drag from this list apart from one coming from elsewhere.
					_dragSource = true;
					DragDropEffects eff = _reportList.DoDragDrop(BuildDataObject(), DragDropEffects.Copy | DragDropEffects.Move);
					_dragSource = false;
					// operation completed: delete source item if moved rather than copied
					if (eff == DragDropEffects.Move)
						DeleteReport(selectedItem, true);
				}
			}
		}
		#endregion

		#region Drag-Drop functions

		/// <summary>
		/// Records where the press happened and in which list, then flags a field drag. It clears
		/// the selection of every field list except lstDetailPart, including the sender when the
		/// sender is one of them.
		/// </summary>
		private void lbField_MouseDown(object sender, MouseEventArgs e)
		{
			// record point and index in lists to prevent unnecessary DoDragDrop calls
			_fieldsPointDown = new Point(e.X, e.Y);
			_fieldsIndexDown = ((ListBox)sender).SelectedIndex;
			_DragDetailField = true;
			lstTotalPrice.SelectedIndex = -1;
			lstTotalPercentage.SelectedIndex = -1;
			lstTotalOption.SelectedIndex = -1;
			lstTotalMiscellaneous.SelectedIndex = -1;

			lstPriceList.SelectedIndex = -1;
			lstZone.SelectedIndex = -1;
			lstMargin.SelectedIndex = -1;
			lstCustomerSell.SelectedIndex = -1;
			lstDealerPurchase.SelectedIndex = -1;

			lstProjectInfo.SelectedIndex = -1;
			lstSalesInfo.SelectedIndex = -1;
			lstPurchaseOrder.SelectedIndex = -1;
			lstShippingInfo.SelectedIndex = -1;
			lstDates.SelectedIndex = -1;
			lstPurchaseInfo.SelectedIndex = -1;
			lstAdditionalCharge.SelectedIndex = -1;

			lstDetailShipping.SelectedIndex = -1;
			lstDetailOptions.SelectedIndex = -1;
			lstDetailTagging.SelectedIndex = -1;
			lstDetailSpecial.SelectedIndex = -1;
			lstDetailMiscellaneous.SelectedIndex = -1;

		}

		private void lbField_MouseMove(object sender, MouseEventArgs e)
		{
			// want to drag selected item
			if ((Control.MouseButtons & MouseButtons.Left) != 0)
			{
				// Only lstDetailPart can start a drag. Its selected index must equal the one saved
				// on mouse down, and the pointer must have moved more than 3 pixels on either
				// axis, for example 4 pixels down. The list control itself is passed as the drag
				// data, with a Move effect.
				int nextIndex = lstDetailPart.SelectedIndex;

				if (nextIndex > -1 && nextIndex == _fieldsIndexDown
					&&	Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
				{
					// start drag operation
					lstDetailPart.DoDragDrop(lstDetailPart, DragDropEffects.Move);
					return;
				}
			}
		}
		#endregion

	}
}
