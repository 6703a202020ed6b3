using System.Drawing;
using System.Windows.Forms;
using C1.C1Report;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
    /// <summary>
    /// The list of the template's reports (ReportItem entries) on the Reports page. It selects one
    /// report at a time, so the selection is a single index or item.
    /// </summary>
    public class ReportList : ListView
    {
        // icon indexes: a plain report, and a report that holds subreport fields
        const int cIconReport = 0;
        const int cIconSubreports = 1;

        public ReportList()
        {
            View = View.Details;
            HeaderStyle = ColumnHeaderStyle.None;
            Columns.Add("Report", 400);
            FullRowSelect = true;
            MultiSelect = false;
            HideSelection = false;
            LabelEdit = true;
            AllowDrop = true;
            SmallImageList = new ImageList();
            SmallImageList.ImageSize = new Size(16, 16);
            SmallImageList.Images.Add(DrawIcon(false));
            SmallImageList.Images.Add(DrawIcon(true));
        }

        /// <summary>
        /// Index of the selected report, or -1 when none is selected. Setting an index out of range
        /// clears the selection.
        /// </summary>
        public int SelectedIndex
        {
            get { return SelectedIndices.Count > 0 ? SelectedIndices[0] : -1; }
            set
            {
                if (value == SelectedIndex)
                    return;
                SelectedItems.Clear();
                if (value >= 0 && value < Items.Count)
                {
                    Items[value].Selected = true;
                    Items[value].Focused = true;
                    Items[value].EnsureVisible();
                }
            }
        }

        /// <summary>
        /// The selected report, or null.
        /// </summary>
        public ReportItem SelectedItem
        {
            get
            {
                int i = SelectedIndex;
                return i < 0 ? null : Items[i] as ReportItem;
            }
        }

        /// <summary>
        /// Shows which reports hold subreport fields: their icon differs from a plain report's.
        /// Called whenever fields are added or removed.
        /// </summary>
        public void UpdateIcons()
        {
            foreach (ListViewItem item in Items)
            {
                ReportItem ri = item as ReportItem;
                int icon = cIconReport;
                if (ri != null && ri._report != null)
                {
                    foreach (Field f in ri._report.Fields)
                    {
                        if (f.Subreport != null)
                        {
                            icon = cIconSubreports;
                            break;
                        }
                    }
                }
                if (item.ImageIndex != icon)
                    item.ImageIndex = icon;
            }
        }

        static Bitmap DrawIcon(bool subreports)
        {
            Bitmap bmp = new Bitmap(16, 16);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.FillRectangle(Brushes.White, 2, 1, 11, 14);
                g.DrawRectangle(Pens.SteelBlue, 2, 1, 11, 14);
                for (int y = 4; y < 13; y += 3)
                    g.DrawLine(Pens.Gray, 4, y, 11, y);
                if (subreports)
                    g.FillRectangle(Brushes.DarkOrange, 8, 9, 7, 6);
            }
            return bmp;
        }
    }
}
