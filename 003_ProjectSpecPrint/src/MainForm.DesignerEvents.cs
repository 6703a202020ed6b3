/*
 * Turns field-list drags and ribbon field tools into new report fields in the C1 report designer,
 * and keeps the property grid in step with the designer's selection. Each list's MouseDown handler
 * stores the press point and selected index in _fieldsPointDown and _fieldsIndexDown, sets
 * _DragDetailField to false and clears the other lists. Its MouseMove handler then starts a drag
 * once the pointer has moved far enough. _designer_DragDrop reads whichever list still has a
 * selection, builds a calculated field at the drop point, checks the target section, then selects
 * the field and checks it for duplicates. _designer_CreateField configures the field the designer
 * creates for a ribbon tool, using the clicked button and _createInfo, and removes it again if it
 * lands in a section that is not allowed.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using System.Linq;
using C1.C1Report;
using C1.Win.C1ReportDesigner;
using C1.Win.C1Ribbon;
using SifDataBase;
using C1.Win.C1Command;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
    public partial class MainForm : C1RibbonForm
    {
        #region Menu 1

        /// <summary>
        /// Stores where the press happened and which item was selected, for
        /// lstPurchaseInfo_MouseMove to compare against. It also clears the other lists, so
        /// _designer_DragDrop, which uses the first list it finds with a selection, takes its text
        /// from this list.
        /// </summary>
        private void lstPurchaseInfo_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = ((ListBox)sender).SelectedIndex;
            // False marks the drag as a general field, so _designer_DragDrop refuses it in the
            // Detail and PageHeader sections.
            _DragDetailField = false;
            // clear selection from other list boxes
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstPriceList.SelectedIndex = -1;
            this.lstZone.SelectedIndex = -1;
            this.lstMargin.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }

        /// <summary>
        /// Starts a drag only while the left button is held, the selection is the item recorded at
        /// MouseDown, and the pointer has moved more than 3 pixels along either axis. For example,
        /// a move of (2, 4) from the press point gives max(2, 4) = 4 &gt; 3 and starts the drag,
        /// while (3, 3) gives 3 and does not.
        /// </summary>
        private void lstPurchaseInfo_MouseMove(object sender, MouseEventArgs e)
        {
            // Control.MouseButtons reads the live button state rather than the event's own button,
            // so moving after a release never starts a drag.
            if ((Control.MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstPurchaseInfo.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown
                    && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    // The list box itself is the drag payload. The drop handler ignores the
                    // payload and reads the list selections directly, which is why the MouseDown
                    // handlers must leave only one list selected.
                    lstPurchaseInfo.DoDragDrop(lstPurchaseInfo, DragDropEffects.Move);
                }
            }

        }

        /// <summary>
        /// Follows the same pattern as lstPurchaseInfo_MouseDown, but for the additional-charge
        /// list, and clears lstPurchaseInfo instead of itself.
        /// </summary>
        private void lstAdditionalCharge_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = ((ListBox)sender).SelectedIndex;
            _DragDetailField = false;
            // clear selection from other list boxes
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstPriceList.SelectedIndex = -1;
            this.lstZone.SelectedIndex = -1;
            this.lstMargin.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }

        /// <summary>
        /// Uses the same left-button, same-index and more-than-3-pixel test as
        /// lstPurchaseInfo_MouseMove before dragging lstAdditionalCharge.
        /// </summary>
        private void lstAdditionalCharge_MouseMove(object sender, MouseEventArgs e)
        {
            if ((Control.MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstAdditionalCharge.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown
                    && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstAdditionalCharge.DoDragDrop(lstAdditionalCharge, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Records the press for lstTotalPrice_MouseMove, marks a general-field drag, and clears
        /// all other lists checked by _designer_DragDrop so this list's item is the one dropped.
        /// </summary>
        private void lstTotalPrice_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = ((ListBox)sender).SelectedIndex;
            _DragDetailField = false;
            // clear selection from other list boxes
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
            this.lstPriceList.SelectedIndex = -1;
            this.lstZone.SelectedIndex = -1;
            this.lstMargin.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
        }

        /// <summary>
        /// Works like lstTotalPrice_MouseDown for the percentage totals list, clearing
        /// lstTotalPrice in its place.
        /// </summary>
        private void lstTotalPercentage_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = ((ListBox)sender).SelectedIndex;
            _DragDetailField = false;
            // clear selection from other list boxes
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
            this.lstPriceList.SelectedIndex = -1;
            this.lstZone.SelectedIndex = -1;
            this.lstMargin.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
        }

        /// <summary>
        /// Works like lstTotalPrice_MouseDown for the option totals list.
        /// </summary>
        private void lstTotalOption_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = ((ListBox)sender).SelectedIndex;
            _DragDetailField = false;
            // clear selection from other list boxes
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
            this.lstPriceList.SelectedIndex = -1;
            this.lstZone.SelectedIndex = -1; 
            this.lstMargin.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
        }

        /// <summary>
        /// Works like lstTotalPrice_MouseDown for the miscellaneous totals list.
        /// </summary>
        private void lstTotalMiscellaneous_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = ((ListBox)sender).SelectedIndex;
            _DragDetailField = false;
            // clear selection from other list boxes
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
            this.lstPriceList.SelectedIndex = -1;
            this.lstZone.SelectedIndex = -1;
            this.lstMargin.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
        }

        /// <summary>
        /// Starts dragging lstTotalPrice under the same conditions as the other MouseMove handlers:
        /// left button down, unchanged index, and more than 3 pixels of travel.
        /// </summary>
        private void lstTotalPrice_MouseMove(object sender, MouseEventArgs e)
        {
            if ((Control.MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstTotalPrice.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown
                    && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstTotalPrice.DoDragDrop(lstTotalPrice, DragDropEffects.Move);
                }
            }

        }

        /// <summary>
        /// Applies the drag-start test for lstTotalPercentage.
        /// </summary>
        private void lstTotalPercentage_MouseMove(object sender, MouseEventArgs e)
        {
            if ((Control.MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstTotalPercentage.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown
                    && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstTotalPercentage.DoDragDrop(lstTotalPercentage, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Applies the drag-start test for lstTotalMiscellaneous.
        /// </summary>
        private void lstTotalMiscellaneous_MouseMove(object sender, MouseEventArgs e)
        {
            if ((Control.MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstTotalMiscellaneous.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown
                    && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstTotalMiscellaneous.DoDragDrop(lstTotalMiscellaneous, DragDropEffects.Move);
                }
            }
        }
        /// <summary>
        /// Applies the drag-start test for lstTotalOption.
        /// </summary>
        private void lstTotalOption_MouseMove(object sender, MouseEventArgs e)
        {
            if ((Control.MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstTotalOption.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown
                    && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstTotalOption.DoDragDrop(lstTotalOption, DragDropEffects.Move);
                }
            }
        }
        /// <summary>
        /// Runs after the user draws a field with a ribbon tool. A default field is added first and
        /// then configured by the branch matching the clicked button, with _createInfo supplying
        /// its text, picture or setup key. The field is then selected and aligned, and it is
        /// deleted again if err was set for a wrong section. A duplicate check against fields
        /// already in the same section runs only when err stays false.
        /// </summary>
        private void _designer_CreateField(object sender, CreateFieldEventArgs e)
        {
            String script = "";
            // Set by a branch when the field is in a section it may not use. The field is still
            // added, so the check after the branches must delete it through the selection.
            bool err = false;
            // The Detail section is the reference for every section rule below. Some fields must
            // sit in it, and Sum( fields must not.
            Section rootSection = _designer.Report.Sections[SectionTypeEnum.Detail];
            // The undo state is saved before any change, so one undo takes the report back to how
            // it was before this field existed.
            _designer.UndoStack.SaveState();
            string name = GetUniqueFieldName("Label");
            FieldCollection fcoll = e.Section.Fields;
            // The field goes into the section the user drew in, with the drawn bounds and no
            // value. The branches below fill in text, flags and scripts.
            Field newField = fcoll.Add(name, null, e.FieldBounds);
            // The ribbon button that started creation. Each branch is picked by comparing against
            // it.
            var btnField = e.CreateFieldInfo as RibbonItem;
            if (btnField == this.rbtnFieldLabel)
            {
                newField.Text = newField.Name;
                newField.Calculated = false;

            }
            else if (btnField == this.rbtnRecordPerPage)
            {
                // A fixed name is used so the scripts below can refer to the field. It is a hidden
                // calculated counter and is only allowed in Detail.
                newField.Name = "RecordPerPage1";
                newField.Text = newField.Name;
                newField.Calculated = true;
                newField.Visible = false;
                if (e.Section != rootSection)
                    err = true;
                //  ===  Add script to OnOpen and OnPrint events
                String script2 = newField.Name + ".Value = 0 ";
                // Any earlier copy of the reset line is cut out before it is prepended, so placing
                // the counter again does not stack copies. For example, an OnOpen of "X" becomes
                // "RecordPerPage1.Value = 0 X", and a second placement still gives the same text.
                script = _designer.Report.OnOpen;
                if (script != null && script.Contains(script2))
                    script = script.Replace(script2, "");
                _designer.Report.OnOpen = script2 + script;
                // The Detail OnPrint script receives the increment line in the same way, with any
                // existing copy removed before it is prepended, so each printed detail record adds
                // 1 to the counter.
                script = _designer.Report.Sections.Detail.OnPrint;
                script2 = newField.Name + ".Value = " + newField.Name + ".Value  + 1 ";
                if (script != null && script.Contains(script2))
                    script = script.Replace(script2, "");
                _designer.Report.Sections.Detail.OnPrint = script2 + script;
            }
            else if (btnField == this.rbtnFieldBoundPicture)
            {
                // Reads the current OnPrint script of the field's own section so that a picture
                // script can be appended to it. The result is written back at the end whether or
                // not anything was added.
                Section sec = _designer.Report.Sections[newField.Section];
                script = sec.OnPrint;
                newField.PictureScale = PictureScaleEnum.Scale;
                newField.Picture = _createInfo;
                // A "Complete" picture is only valid in Detail. In any other section its script is
                // not appended and err removes the field.
                if (_createInfo == "Complete")
                {
                    newField.Name = _Complete;
                    newField.Tag = _Complete;
                    if (e.Section != rootSection)
                        err = true;
                    else
                        script += script_Complete;
                }
                else if (_createInfo == "Pictures")
                {
                    // A "Pictures" field is tagged "BoundPicture" and gets script_Image appended
                    // to its section's OnPrint in any section.
                    newField.Name = _BoundPictureField;
                    newField.Tag = "BoundPicture";
                    script += script_Image;
                }
                sec.OnPrint = script;
                newField.Calculated = false;
            }
            else if (btnField == this.rbtnFieldDataField || btnField == this.rbtnFieldCalculated)
            {
                // With no _createInfo the field shows the literal text "data" and is not
                // calculated. Otherwise _createInfo becomes a calculated expression.
                newField.Text = _createInfo != null ? _createInfo : "data";
                newField.Calculated = _createInfo != null;
                newField.CanGrow = true;
                // Expressions containing "Sum(" are shown as currency and are refused in Detail,
                // so an aggregate has to go in a header or footer section.
                if (newField.Text.Contains("Sum("))
                {
                    newField.Format = "Currency";
                    newField.Align = FieldAlignEnum.GeneralTop;
                    if (e.Section == rootSection)
                        err = true;
                }
            }
            else if (btnField == this.rbtnFieldBarCode1  || btnField == this.rbtnFieldBarCode)
            {
                // Barcodes use Code39 and are allowed only in the Detail section.
                newField.Text = _createInfo != null ? _createInfo : "barCode";
                newField.Calculated = _createInfo != null;
                newField.BarCode = BarCodeEnum.Code39;
                if (e.Section != rootSection)
                    err = true;
            }
            else if (btnField == this.rbtnFieldCommonCalculated)
            {
                // CommonFields.SetupField may replace newField through ref, using the item header
                // and detail scripts. Only the item line number field is limited to Detail.
                CommonFields.SetupField(_designer.Report, ref newField, _createInfo, script_Item_Header_OnFormat, script_Item_Detail_OnFormat);
                if (newField.Name == AppGlobal.ItemLineNumber && e.Section != rootSection)
                    err = true;
            }
            else if (btnField == this.rbtnFieldCheckBox)
            {
                // The check box, rich text and unbound picture tools follow the same rule as data
                // fields. _createInfo, when given, becomes a calculated expression, and otherwise
                // a placeholder text is used.
                newField.Text = _createInfo != null ? _createInfo : "checkBox";
                newField.Calculated = _createInfo != null;
                newField.CheckBox = CheckBoxEnum.CheckBox;
            }
            else if(btnField  == this.rbtnFieldRtf)
            {                
                newField.Text = _createInfo != null ? _createInfo : "richText";
                newField.Calculated = _createInfo != null;
                newField.RTF = true;
            }
            else if (btnField == this.rbtnFieldUnboundPicture)
            {
                newField.Picture = _createInfo;
                newField.PictureScale = PictureScaleEnum.Scale;
                newField.Calculated = false;
            }
            else if (btnField == this.rbtnFieldSubReport)
            {
                // Finds the report list entry whose display text equals _createInfo. It skips the
                // report being edited, so a report is never set as its own subreport. When nothing
                // matches, the field stays a plain empty field.
                foreach (ReportItem ri in _reportList.Items)
                {
                    if (ri.ToString() == _createInfo && ri._report != this._designer.Report)
                    {
                        newField.Subreport = ri._report;
                        newField.CanGrow = true;
                        break;
                    }
                }
                _reportList.UpdateIcons();
            }
            else if (btnField == this.rbtnFieldPageBreak)
            {
                // The field forces a page break after itself and carries no value.
                newField.ForcePageBreak = ForcePageBreakEnum.After;
                newField.Calculated = false;
            }
            else if (btnField == this.rbtnFieldRectangle)
            {
                newField.BorderStyle = BorderStyleEnum.Solid;
                newField.Calculated = false;
            }
            else if (btnField == this.rbtnFieldLine)
            {
                // Drawn areas that are much wider than tall, or taller than wide, stay straight
                // lines. For example, 100×10 fails 10 >= 100/8 = 12 and gives NoSlant, while
                // 100×40 passes and gets a diagonal.
                LineSlantEnum ls = LineSlantEnum.NoSlant;
                Rectangle rect = e.ClientBounds;
                if (rect.Width >= rect.Height / 8 && rect.Height >= rect.Width / 8)
                {
                    Point cursorPos = _designer.PointToClient(Control.MousePosition);
                    // The diagonal runs toward the corner nearest the current mouse position. A
                    // pointer near the top-left or bottom-right gives Backslash, and any other
                    // corner gives Slash.
                    var isLeft = Math.Abs(cursorPos.X - rect.X) < Math.Abs(cursorPos.X - rect.Right);
                    var isTop = Math.Abs(cursorPos.Y - rect.Y) < Math.Abs(cursorPos.Y - rect.Bottom);
                    ls = (isLeft && isTop) || (!isLeft && !isTop) ? LineSlantEnum.Backslash : LineSlantEnum.Slash;
                }
                newField.BorderStyle = BorderStyleEnum.Solid;
                newField.LineSlant = ls;
                newField.Calculated = false;
            }
            else if (btnField == this.rbtnFieldGradient)
            {
                // The default field is swapped for a Gradient custom field, which is cloned and
                // then given a unique name and the drawn bounds before it is added back.
                fcoll.Remove(newField);
                newField = new C1.C1Report.CustomFields.Gradient();
                newField = (Field)newField.Clone();
                newField.Tag = "Gradient";
                newField.BorderStyle = BorderStyleEnum.Transparent;
                newField.PictureScale = PictureScaleEnum.Scale;
                newField.Name = GetUniqueFieldName("Gradient");
                newField.Text = "";
                newField.Calculated = false;
                newField.Bounds = e.FieldBounds;
                fcoll.Add(newField);
            }
            else if (btnField == this.rbtnItemNumber)
            {
                CommonFields.SetupField(_designer.Report, ref newField, CommonFields.ItemLineNumber, script_Item_Header_OnFormat, script_Item_Detail_OnFormat);
                if (e.Section != rootSection)
                    err = true;
            }
            else if (btnField.Tag is C1.C1Report.Field)
            {
                // Buttons whose Tag holds a Field act as templates. A clone is added, so later
                // placements start from the unchanged template.
                fcoll.Remove(newField);
                newField = btnField.Tag as C1.C1Report.Field;
                newField = (Field)newField.Clone();
                newField.Name = GetUniqueFieldName("Custom");
                newField.Bounds = e.FieldBounds;
                fcoll.Add(newField);
            }
            else
            {
                if (btnField == this.rbtnFieldSubReport)
                    _reportList.UpdateIcons();
            }

            // Common finish for every tool: mark the report changed, end creation mode, and make
            // the new field the only selection.
            _dirty = true;
            _designer.CreateFieldInfo = null;
            _designer.SelectedFields = new Field[] { newField };
            _designer.AlignSelectedFields(AlignOperationEnum.AlignSameLeft);
            _designer.AlignSelectedFields(AlignOperationEnum.AlignSameTop);
            this.UpdateUI();
            // The wrong-section field is already in the report. DoDeleteFields is called while it
            // is the only selection, and the duplicate check below is skipped.
            if (err)
            {
                System.Media.SystemSounds.Beep.Play();
                AppUtils.Warn(newField.Text + " cannot be placed in " + e.Section.Name + " section.", "Invalid section for the field");
                DoDeleteFields();
                return;
            }
            // Compares the new field with every other report field in the same section. The last
            // entry is taken to be the new field itself. Calculated fields match by expression
            // text and others match by name, and each match asks the user whether to keep the
            // field.
            for (int i = 0; i < _designer.Report.Fields.Count; i++)
                if (newField.Calculated)
                {
                    if (newField.Text == _designer.Report.Fields[i].Text && i != _designer.Report.Fields.Count - 1 && newField.Section == _designer.Report.Fields[i].Section)
                        DeleteDuplicateField(newField.Text + " has already in " + newField.Section.ToString() + " section.");
                }
                else if (newField.Name == _designer.Report.Fields[i].Name && i != _designer.Report.Fields.Count - 1 && newField.Section == _designer.Report.Fields[i].Section)
                    DeleteDuplicateField(newField.Name + " has already in " + newField.Section.ToString() + " section.");
        }

        /// <summary>
        /// Shows the given message, asks for confirmation, and deletes the current selection unless
        /// the answer is Yes. Callers select the new field first, so "No" removes the field just
        /// added.
        /// </summary>
        private void DeleteDuplicateField(string msg)
        {
            {
                if (Ask(msg + "\n\r Are you sure you want to apply this field?") != DialogResult.Yes)
                    DoDeleteFields();
                return;
            }
        }

        /// <summary>
        /// Shows the selected fields in the property grid, or else the selected section, or else
        /// the report. When _useFieldWrappers is set, wrapper objects are shown in place of the raw
        /// C1 objects. Any pending field-creation info is cleared.
        /// </summary>
        private void _designer_SelectionChanged(object sender, EventArgs e)
        {
            object[] sel = _designer.SelectedFields;
            if (sel.Length > 0)
                _propGrid.SelectedObjects = _useFieldWrappers ? FieldWrapper.Create(sel) : sel;
            else if (_designer.SelectedSection != null)
                _propGrid.SelectedObject = _useFieldWrappers ? SectionWrappers.Create(_designer.SelectedSection) : _designer.SelectedSection;
            else if (_designer.Report != null)
                _propGrid.SelectedObject = _useFieldWrappers ? ReportWrappers.Create(_designer.Report) : _designer.Report;
            else
                _propGrid.SelectedObject = null;
            _designer.CreateFieldInfo = null;
            this.UpdateUI();
        }

        /// <summary>
        /// Handles a drop of a list item onto the designer. It gives up silently when no field list
        /// has a selection, when no report is selected in the report list, or when the drop point
        /// is outside any section.
        /// </summary>
        private void _designer_DragDrop(object sender, DragEventArgs e)
        {
            if (lstDetailPart.SelectedIndex < 0 && lstDetailShipping.SelectedIndex < 0 &&
                lstDetailOptions.SelectedIndex < 0 && lstDetailTagging.SelectedIndex < 0 && lstDetailSpecial.SelectedIndex < 0
                && lstDetailMiscellaneous.SelectedIndex < 0 && lstProjectInfo.SelectedIndex < 0 && lstSalesInfo.SelectedIndex < 0
                && lstPurchaseOrder.SelectedIndex < 0 && lstShippingInfo.SelectedIndex < 0 && lstDates.SelectedIndex < 0
                && lstPurchaseInfo.SelectedIndex < 0 && lstAdditionalCharge.SelectedIndex < 0 && lstPriceList.SelectedIndex < 0
                && lstZone.SelectedIndex < 0 && lstMargin.SelectedIndex < 0 && lstCustomerSell.SelectedIndex < 0
                && lstDealerPurchase.SelectedIndex < 0
                && lstTotalPrice.SelectedIndex < 0 && lstTotalPercentage.SelectedIndex < 0 && lstTotalOption.SelectedIndex < 0
                && lstTotalMiscellaneous.SelectedIndex < 0
                )
                return;
            ReportItem ri = _reportList.SelectedItem;
            if (ri == null || ri._report == null)
                return;

            // The drag coordinates are in screen space, so they are converted to designer client
            // coordinates before the hit test.
            Point pt = _designer.PointToClient(new Point(e.X, e.Y));
            HitTestInfo hti = _designer.HitTest(pt.X, pt.Y);

            if (hti.Section == null)
                return;

            // The text comes from the first list with a selection, in this order. The MouseDown
            // handlers normally leave only one list selected.
            Field fld = new Field();
            if (lstDetailPart.SelectedIndex >= 0)
            {
                fld.Text = lstDetailPart.SelectedItem.ToString();
            }
            else if (lstDetailShipping.SelectedIndex >= 0)
            {
                fld.Text = lstDetailShipping.SelectedItem.ToString();
            }
            else if (lstDetailSpecial.SelectedIndex >= 0)
            {
                fld.Text = lstDetailSpecial.SelectedItem.ToString();
            }
            else if (lstDetailOptions.SelectedIndex >= 0)
            {
                fld.Text = lstDetailOptions.SelectedItem.ToString();
            }
            else if (lstDetailTagging.SelectedIndex >= 0)
            {
                fld.Text = lstDetailTagging.SelectedItem.ToString();
            }
            else if (lstDetailMiscellaneous.SelectedIndex >= 0)
            {
                fld.Text = lstDetailMiscellaneous.SelectedItem.ToString();
            }
            else if (lstProjectInfo.SelectedIndex >= 0)
            {
                fld.Text = lstProjectInfo.SelectedItem.ToString();
            }
            else if (lstSalesInfo.SelectedIndex >= 0)
            {
                fld.Text = lstSalesInfo.SelectedItem.ToString();
            }
            else if (lstPurchaseOrder.SelectedIndex >= 0)
            {
                fld.Text = lstPurchaseOrder.SelectedItem.ToString();
            }
            else if (lstShippingInfo.SelectedIndex >= 0)
            {
                fld.Text = lstShippingInfo.SelectedItem.ToString();
            }
            else if (lstDates.SelectedIndex >= 0)
            {
                fld.Text = lstDates.SelectedItem.ToString();
            }
            else if (lstPurchaseInfo.SelectedIndex >= 0)
            {
                fld.Text = lstPurchaseInfo.SelectedItem.ToString();
            }
            else if (lstAdditionalCharge.SelectedIndex >= 0)
            {
                fld.Text = lstAdditionalCharge.SelectedItem.ToString();
            }
            else if (lstTotalPrice.SelectedIndex >= 0)
            {
                fld.Text = lstTotalPrice.SelectedItem.ToString();
            }
            else if (lstTotalPercentage.SelectedIndex >= 0)
            {
                fld.Text = lstTotalPercentage.SelectedItem.ToString();
            }
            else if (lstTotalOption.SelectedIndex >= 0)
            {
                fld.Text = lstTotalOption.SelectedItem.ToString();
            }
            else if (lstTotalMiscellaneous.SelectedIndex >= 0)
            {
                fld.Text = lstTotalMiscellaneous.SelectedItem.ToString();
            }
            else if (lstPriceList.SelectedIndex >= 0)
            {
                fld.Text = lstPriceList.SelectedItem.ToString();
            }
            else if (lstDealerPurchase.SelectedIndex >= 0)
            {
                fld.Text = lstDealerPurchase.SelectedItem.ToString();
            }
            else if (lstCustomerSell.SelectedIndex >= 0)
            {
                fld.Text = lstCustomerSell.SelectedItem.ToString();
            }
            else if (lstMargin.SelectedIndex >= 0)
            {
                fld.Text = lstMargin.SelectedItem.ToString();
            }
            else if (lstZone.SelectedIndex >= 0)
            {
                fld.Text = lstZone.SelectedItem.ToString();
            }
            // The field name is derived from the item text with a "sifData_" prefix, made unique
            // by GetUniqueFieldName. The Text itself is the calculated expression.
            fld.Name = GetUniqueFieldName("sifData_" + fld.Text);
            fld.Calculated = true;
            // These money items are formatted as currency. Percent items and every other item are
            // centered.
            if (fld.Text == "List_Price" || fld.Text == "Extended_List_Price" || fld.Text == "Customer_Discount" || fld.Text == "Extended_Customer_Discount"
                || fld.Text == "Sell_Price" || fld.Text == "Extended_Sell_Price" || fld.Text == "Purchase_Price" || fld.Text == "Extended_Purchase_Price"
                || fld.Text == "Margin_Dollars" || fld.Text == "Extended_Margin_Dollars" || fld.Text == "Total_List_Price" || fld.Text == "Total_Sell_Price"
                || fld.Text == "Total_Purchase_Price" || fld.Text == "Total_Margin" || fld.Text == "Total_Sell_Discount" || fld.Text == "Total_Additional_Charges"
                || fld.Text == "Total_Sell_Order_Price" || fld.Text == "Total_Purchase_Order_Price" || fld.Text == "Total_Option_ListPrice" || fld.Text == "Option_List_Price_SUM"
                || fld.Text == "Additional_Charges")
            {
                fld.Format = "Currency";
                fld.Align = FieldAlignEnum.GeneralTop;
            }
            else if(fld.Text == "Total_Sell_Percent" || fld.Text == "Total_Purchase_Percent" || fld.Text == "Total_Margin_Percent"
                || fld.Text == "Purchase_Percent" || fld.Text == "Sell_Percent" || fld.Text == "Margin_Percent")
            {
                fld.Align = FieldAlignEnum.CenterTop;
            }
            else
            {
                fld.Align = FieldAlignEnum.CenterTop;
            }
            // The field is placed at the drop point inside the hit section, with the fixed drop
            // size cDropFieldWidth by cDropFieldHeight.
            fld.Section = hti.Section.Type;
            fld.Left = hti.SectionX;
            fld.Top = hti.SectionY;
            fld.Width = cDropFieldWidth;
            fld.Height = cDropFieldHeight;
            fld.CanGrow = true;
            bool bSelect = false;
            // Detail fields are refused in Header, Footer, PageHeader and PageFooter. General
            // fields are refused in Detail and PageHeader. A refused field is never added, and
            // alignment and the duplicate check below run only for an added field, the selection.
            if (_DragDetailField)
            {
                if (hti.Section.Name == "Header" || hti.Section.Name == "Footer" || hti.Section.Name == "PageHeader" || hti.Section.Name == "PageFooter")
                {
                    AppUtils.Warn("Detail field must be dropped to the Detail Section.", "Drag drop");
                    System.Media.SystemSounds.Beep.Play();
                }
                else
                {
                    ri._report.Fields.Add(fld);
                    bSelect = true;
                }
            } else if (hti.Section.Name != "Detail" & hti.Section.Name != "PageHeader")
            {
                ri._report.Fields.Add(fld);
                bSelect = true;
            }
            else
            {
                AppUtils.Warn("General field can not be dropped to the Detail Section.", "Drag drop");
                System.Media.SystemSounds.Beep.Play();
            }
            // The designer is refreshed whether or not the field was added, so a refused drop
            // leaves the view unchanged.
            _designer.Refresh();
            if (bSelect)
            {
                _dirty = true;
                _designer.SelectedFields = new Field[] { fld };
                this._designer.AlignSelectedFields(AlignOperationEnum.AlignSameTop);
                this._designer.AlignSelectedFields(AlignOperationEnum.AlignSameLeft);
            }
            // The duplicate check runs only for an added field. Items match by expression text
            // within the same section, and the last report field is skipped as the one just
            // dropped.
            for (int i = 0; i < _designer.Report.Fields.Count; i++)
                if (bSelect && fld.Text == _designer.Report.Fields[i].Text && i != _designer.Report.Fields.Count - 1 && fld.Section == _designer.Report.Fields[i].Section)
                    DeleteDuplicateField(fld.Text + " has already in " + fld.Section.ToString() + " section.");
        }
        #endregion
    }
}
