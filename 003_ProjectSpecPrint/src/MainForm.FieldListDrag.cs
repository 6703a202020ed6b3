/*
 * Lets the user drag a field name out of the form's many field list boxes. Each list has a
 * MouseDown handler and a MouseMove handler that work as a pair through three shared fields. The
 * press stores the pointer position, the pressed list's selected index and the _DragDetailField
 * flag, and clears the selection in the other field lists so only one list holds a selected field.
 * The move handler starts a Move drag that carries the list box itself. It does so only while the
 * left button is held, the same item is still selected, and the pointer has moved more than 3
 * pixels on either axis. The options list also sets a hover tooltip for two of its items while the
 * left button is not held.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using C1.Win.C1Ribbon;
using C1.Win.C1Command;
using C1.C1Preview;
using C1.C1Report;
using C1.Win.C1Preview;
using SifDataBase;
using System.ComponentModel.Design;
using C1.Win.C1ReportDesigner;

namespace ProjectSpecPrint
{
    public partial class MainForm : C1.Win.C1Ribbon.C1RibbonForm
    {
        #region Methods

        /// <summary>
        /// Records the start of a possible drag from the shipping detail list.
        /// lstDetailShipping_MouseMove compares against the position and index saved here. The
        /// index is read from the sender, so it belongs to whichever ListBox raised the event.
        /// _DragDetailField is set true, which puts this list in the same group as the other detail
        /// lists and the price, zone, margin, customer sell and dealer purchase lists.
        /// </summary>
        private void lstDetailShipping_MouseDown(object sender, MouseEventArgs e)
        {
            // e.X and e.Y are client coordinates of the list, the same space MouseMove reports in,
            // so the later distance test compares like with like.
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            // Clearing every other field list leaves the shipping list as the only one with a
            // selection, so a field picked earlier in another list is no longer shown as selected.
            // Setting -1 on a list that already has no selection leaves it unchanged.
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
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
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }

        /// <summary>
        /// Turns a press on the shipping list into a drag. Control.MouseButtons reports the buttons
        /// held at this moment, and the bitwise test passes whenever the left button is among them.
        /// The drag starts only when an item is selected, it is the index recorded at press, and
        /// the pointer has moved more than 3 pixels on either axis. For a press at (10,20), a move
        /// to (12,24) gives max(2,4)=4 and starts the drag; (13,23) gives max(3,3)=3 and does not.
        /// </summary>
        private void lstDetailShipping_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstDetailShipping.SelectedIndex;
                // Using Math.Max of the two axis distances makes the dead zone a square of 3
                // pixels each side of the press point, so small jitter during a click never begins
                // a drag.
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    // The ListBox itself is passed as the drag data, not the item text, so
                    // whatever handles the drop has to take the field from the control's
                    // selection. DoDragDrop does not return until the drag is dropped or
                    // cancelled.
                    lstDetailShipping.DoDragDrop(lstDetailShipping, DragDropEffects.Move);
                }
            }

        }

        /// <summary>
        /// Press bookkeeping for the tagging list, the same as for the shipping list. It saves
        /// position and index, sets _DragDetailField true, and clears the selection in every other
        /// field list, including the shipping list.
        /// </summary>
        private void lstDetailTagging_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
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
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }



        /// <summary>
        /// Drag check for the tagging list. It reads lstDetailTagging directly rather than the
        /// sender, so it only matches presses recorded by lstDetailTagging_MouseDown. The same
        /// more-than-3-pixel rule applies.
        /// </summary>
        private void lstDetailTagging_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstDetailTagging.SelectedIndex;
                // The index test also stops a drag when the selection moved to another item after
                // the press, for example by keyboard, because the index then differs from
                // _fieldsIndexDown.
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstDetailTagging.DoDragDrop(lstDetailTagging, DragDropEffects.Move);
                }
            }

        }

        /// <summary>
        /// Press bookkeeping for the options list. It follows the same steps as the other detail
        /// lists and leaves lstDetailOptions as the only list with a selection.
        /// </summary>
        private void lstDetailOptions_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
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
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }
        /// <summary>
        /// Handles both the drag and the options list's hover hint. With the left button held it
        /// runs the usual drag check. Otherwise it sets toolTip1's text for the item under the
        /// pointer, so the hint follows the pointer from item to item.
        /// </summary>
        private void lstDetailOptions_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstDetailOptions.SelectedIndex;
                // The drag condition is identical to the other lists: an item is selected, it is
                // the pressed index, and the pointer is more than 3 pixels from the press point.
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstDetailOptions.DoDragDrop(lstDetailOptions, DragDropEffects.Move);
                }
            }
            else
            {
                // IndexFromPoint takes client coordinates, which MouseEventArgs already supplies.
                // It returns -1 when the point is not over an item, for example below the last
                // one. The bounds test keeps the Items lookup below from throwing.
                Point p = new Point(e.X, e.Y);
                int index = this.lstDetailOptions.IndexFromPoint(p);
                if (index > -1 && index < this.lstDetailOptions.Items.Count)
                {
                    // Items are matched by their ToString text, so the hints depend on the exact
                    // item strings. Only these two entries get a hint.
                    string t = this.lstDetailOptions.Items[index].ToString();
                    if (t == "Option_Code_Horizontal")
                    {
                        this.toolTip1.SetToolTip(this.lstDetailOptions, "display option code in one line.");
                    }
                    else if (t == "Option_Description_Horizontal")
                    {
                        this.toolTip1.SetToolTip(this.lstDetailOptions, "display option description in one line.");

                    }
                    else
                    {
                        // Any other item sets empty text, so a hint shown for one of the two
                        // entries does not stay on screen when the pointer moves to another item.
                        this.toolTip1.SetToolTip(this.lstDetailOptions, "");

                    }
                }
            }
        }
        /// <summary>
        /// Press bookkeeping for the special detail list. Like the other detail lists it sets
        /// _DragDetailField true and clears the selection in every other field list.
        /// </summary>
        private void lstDetailSpecial_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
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
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }

        /// <summary>
        /// Drag check for the special detail list. It reads lstDetailSpecial and compares against
        /// the index and point recorded by lstDetailSpecial_MouseDown.
        /// </summary>
        private void lstDetailSpecial_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstDetailSpecial.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    // As with the other lists, the drag carries the control, and its SelectedIndex
                    // is what identifies the dragged field.
                    lstDetailSpecial.DoDragDrop(lstDetailSpecial, DragDropEffects.Move);
                }
            }

        }


        /// <summary>
        /// Press bookkeeping for the miscellaneous detail list. It is the last of the detail group
        /// here and clears the selection in every other field list.
        /// </summary>
        private void lstDetailMiscellaneous_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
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
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
        }

        /// <summary>
        /// Drag check for the miscellaneous detail list. The drag starts only while the left button
        /// is held, the selected index equals the recorded one, and the pointer has moved more than
        /// 3 pixels along either axis.
        /// </summary>
        private void lstDetailMiscellaneous_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstDetailMiscellaneous.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstDetailMiscellaneous.DoDragDrop(lstDetailMiscellaneous, DragDropEffects.Move);
                }
            }

        }
        /// <summary>
        /// Press bookkeeping for the price list. The method name says lstPrice, but its move
        /// partner reads lstPriceList, and this handler clears every field list except
        /// lstPriceList, so the two agree on which list is active. The price group sets
        /// _DragDetailField true, the same as the detail lists.
        /// </summary>
        private void lstPrice_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            // The index comes from the sender; it only lines up with lstPrice_MouseMove when the
            // sender is lstPriceList, because that handler compares against
            // lstPriceList.SelectedIndex.
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            this.lstZone.SelectedIndex = -1;
            this.lstMargin.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }

        /// <summary>
        /// Drag check for the price list. It uses lstPriceList for both the index test and the drag
        /// source.
        /// </summary>
        private void lstPrice_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstPriceList.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstPriceList.DoDragDrop(lstPriceList, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Press bookkeeping for the zone list. It belongs to the price group, so it sets
        /// _DragDetailField true and clears lstPriceList along with every other field list.
        /// </summary>
        private void lstZone_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            this.lstPriceList.SelectedIndex = -1;
            this.lstMargin.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }

        /// <summary>
        /// Drag check for the zone list. A press that selects nothing leaves SelectedIndex at -1,
        /// and the first test then blocks any drag.
        /// </summary>
        private void lstZone_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstZone.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstZone.DoDragDrop(lstZone, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Press bookkeeping for the margin list. It sets _DragDetailField true and leaves
        /// lstMargin as the only list with a selection.
        /// </summary>
        private void lstMargin_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            this.lstPriceList.SelectedIndex = -1;
            this.lstZone.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }

        /// <summary>
        /// Drag check for the margin list, with the same 3-pixel threshold measured from the point
        /// saved in lstMargin_MouseDown.
        /// </summary>
        private void lstMargin_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstMargin.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstMargin.DoDragDrop(lstMargin, DragDropEffects.Move);
                }
            }

        }

        /// <summary>
        /// Press bookkeeping for the customer sell list. It sets _DragDetailField true and clears
        /// the selection in the other price lists and in all the general and detail lists.
        /// </summary>
        private void lstCustomerSell_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            this.lstPriceList.SelectedIndex = -1;
            this.lstZone.SelectedIndex = -1;
            this.lstMargin.SelectedIndex = -1;
            this.lstDealerPurchase.SelectedIndex = -1;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }

        /// <summary>
        /// Drag check for the customer sell list. It starts a Move drag carrying lstCustomerSell
        /// once the pointer leaves the 3-pixel dead zone.
        /// </summary>
        private void lstCustomerSell_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstCustomerSell.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstCustomerSell.DoDragDrop(lstCustomerSell, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Press bookkeeping for the dealer purchase list, the last list in the price group. It
        /// sets _DragDetailField true and clears the selection in every other field list.
        /// </summary>
        private void lstDealerPurchase_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = true;
            this.lstPriceList.SelectedIndex = -1;
            this.lstZone.SelectedIndex = -1;
            this.lstMargin.SelectedIndex = -1;
            this.lstCustomerSell.SelectedIndex = -1;
            this.lstTotalPrice.SelectedIndex = -1;
            this.lstTotalPercentage.SelectedIndex = -1;
            this.lstTotalOption.SelectedIndex = -1;
            this.lstTotalMiscellaneous.SelectedIndex = -1;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
            this.lstAdditionalCharge.SelectedIndex = -1;
            this.lstDetailPart.SelectedIndex = -1;
            this.lstDetailShipping.SelectedIndex = -1;
            this.lstDetailOptions.SelectedIndex = -1;
            this.lstDetailTagging.SelectedIndex = -1;
            this.lstDetailSpecial.SelectedIndex = -1;
            this.lstDetailMiscellaneous.SelectedIndex = -1;
        }

        /// <summary>
        /// Drag check for the dealer purchase list. It reads lstDealerPurchase for both the index
        /// comparison and the drag source.
        /// </summary>
        private void lstDealerPurchase_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstDealerPurchase.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstDealerPurchase.DoDragDrop(lstDealerPurchase, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Press bookkeeping for the general fields. It sets _DragDetailField false, which splits
        /// the lists into two groups: the project info, sales info, purchase order, shipping info
        /// and dates handlers set it false, and the detail and price handlers set it true. This
        /// handler clears every field list except lstProjectInfo, the list that
        /// lbGeneralFields_MouseMove reads.
        /// </summary>
        private void lbGeneralFields_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            // Because every press overwrites this flag, it always describes the group of the most
            // recent press on a list handled here.
            _DragDetailField = false;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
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
        /// Drag check for the general fields. It reads lstProjectInfo rather than the sender, so
        /// the recorded index is compared with that list's selection and the drag carries
        /// lstProjectInfo.
        /// </summary>
        private void lbGeneralFields_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstProjectInfo.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstProjectInfo.DoDragDrop(lstProjectInfo, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Press bookkeeping for the sales info list. It sets _DragDetailField false like the other
        /// general-information lists and clears the selection in every other field list, including
        /// lstProjectInfo.
        /// </summary>
        private void lstSalesInfo_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = false;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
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
        /// Drag check for the sales info list. The drag starts only while the left button is held,
        /// the selected index is the pressed one, and the pointer has moved more than 3 pixels.
        /// </summary>
        private void lstSalesInfo_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstSalesInfo.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstSalesInfo.DoDragDrop(lstSalesInfo, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Press bookkeeping for the purchase order list. It is in the general group, so
        /// _DragDetailField is false, and all other field lists lose their selection.
        /// </summary>
        private void lstPurchaseOrder_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = false;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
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
        /// Drag check for the purchase order list. It uses lstPurchaseOrder as both the index
        /// source and the drag data.
        /// </summary>
        private void lstPurchaseOrder_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstPurchaseOrder.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstPurchaseOrder.DoDragDrop(lstPurchaseOrder, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Press bookkeeping for the shipping info list, not to be confused with the shipping
        /// detail list. This one sets _DragDetailField false and clears lstDetailShipping along
        /// with the others.
        /// </summary>
        private void lstShippingInfo_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = false;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstDates.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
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
        /// Drag check for the shipping info list. It compares lstShippingInfo's selection with the
        /// index recorded at its press before starting the drag.
        /// </summary>
        private void lstShippingInfo_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstShippingInfo.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstShippingInfo.DoDragDrop(lstShippingInfo, DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// Press bookkeeping for the dates list, the last of the general group. It sets
        /// _DragDetailField false and clears the selection in every other field list.
        /// </summary>
        private void lstDates_MouseDown(object sender, MouseEventArgs e)
        {
            _fieldsPointDown = new Point(e.X, e.Y);
            _fieldsIndexDown = (sender as ListBox).SelectedIndex;
            _DragDetailField = false;
            this.lstProjectInfo.SelectedIndex = -1;
            this.lstSalesInfo.SelectedIndex = -1;
            this.lstPurchaseOrder.SelectedIndex = -1;
            this.lstShippingInfo.SelectedIndex = -1;
            this.lstPurchaseInfo.SelectedIndex = -1;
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
        /// Drag check for the dates list. A move of 4 pixels in either direction from the press
        /// point starts the drag, provided the left button is held and the pressed item is still
        /// selected.
        /// </summary>
        private void lstDates_MouseMove(object sender, MouseEventArgs e)
        {
            if ((MouseButtons & MouseButtons.Left) != 0)
            {
                int index = lstDates.SelectedIndex;
                if (index > -1 && index == _fieldsIndexDown && Math.Max(Math.Abs(e.X - _fieldsPointDown.X), Math.Abs(e.Y - _fieldsPointDown.Y)) > 3)
                {
                    lstDates.DoDragDrop(lstDates, DragDropEffects.Move);
                }
            }
        }

        #endregion Methods
    }
}
