/*
 * Wraps the open and save file dialogs with a shared filter for XML report templates and an "xml"
 * default extension. Each method returns the chosen path, or null when the dialog is cancelled or
 * no name is given.
 */
using System.Windows.Forms;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
    public static class AppDlgs
    {
        private static string _fileFilter = "Report Template Files (*.xml)|*.xml|All Files  (*.*)|*.*";
        /// <summary>
        /// Read once from AppUtils.defaultTemplatePath when the class is initialized, and used only
        /// by OpenFiles.
        /// </summary>
        private static string _InitDir = ProjectSpecPrint.Util.AppUtils.defaultTemplatePath;
        private static string _defExt = "xml";
        private static string _defFile = "*.xml";

        public static string OpenFiles(string Title, string FileName)
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Title = Title;
                // With a null name the "*.xml" pattern fills the name box.
                dlg.FileName = (FileName == null) ? _defFile : FileName;
                dlg.Filter = _fileFilter;
                dlg.InitialDirectory = _InitDir;
                dlg.DefaultExt = _defExt;
                // Cancel and an empty name both give null, so callers need to test only one value.
                if (dlg.ShowDialog() != DialogResult.OK || dlg.FileName.Length == 0)
                    return null;

                return dlg.FileName;
            }
        }

        public static string SaveFile(string title)
        {
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                // When a shortcut is picked, the path of its target is returned, not the shortcut
                // file.
                dlg.DereferenceLinks = true;
                dlg.Title = title;
                dlg.FileName = _defFile;
                dlg.DefaultExt = _defExt;
                dlg.Filter = _fileFilter;
                dlg.FilterIndex = 0;

                if (dlg.ShowDialog() != DialogResult.OK || dlg.FileName.Length == 0)
                    return null;

                return dlg.FileName;
            }
        }
    }
}
