/*
 * Starts one of three modal entry points for a data file path: the template picker (StartForm), or
 * MainForm in design or preview mode. The designer and the preview choose what to open from the
 * saved recent-report and recent-file lists, pruning bad entries first. The preview falls back to
 * the template picker when no recent report is left. Each path ends, once the dialog closes, by
 * deleting the file named in AppDataSource.sifDataSource and clearing that field.
 */
using System.IO;
using System.Collections;
using System.Windows.Forms;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
    public static class AppStart
    {
        /// <summary>
        /// Cleanup runs only after ShowDialog returns. File.Exists returns false for a null path,
        /// so the delete is skipped when no data file was recorded.
        /// </summary>
        public static void StartReportTemplate(string _sifPath)
        {
            StartForm dlg = new StartForm(_sifPath);
            dlg.ShowDialog();

            if (File.Exists(AppDataSource.sifDataSource))
            {
                File.Delete(AppDataSource.sifDataSource);
            }
            AppDataSource.sifDataSource = null;
        }

        public static void StartReportDesigner(string _sifPath)
        {
            string _templatePath = null;
            string _reportName = null;

            // Pruned recent files are written back only when removeBadFiles raised
            // AppSettings.changedList, and the flag is reset afterwards so the next check starts
            // from false.
            ArrayList recentFiles = AppSettings.LoadList(AppGlobal.recentFiles);
            if(recentFiles!=null)
            {
                recentFiles = AppSettings.removeBadFiles(recentFiles);
                if(AppSettings.changedList)
                {
                    AppSettings.SaveList(AppGlobal.recentFiles, recentFiles, false);
                    AppSettings.changedList = false;
                }
            }
            ArrayList recentReports = AppSettings.LoadList(AppGlobal.recentReports);
            // A null result from removeBadReports keeps the list as it was loaded.
            ArrayList cleanList = AppSettings.removeBadReports(recentReports);
            if(cleanList!=null)
            {
                recentReports = cleanList;
            }

            if(recentFiles!=null && recentFiles.Count>0)
            {
                if (recentReports.Count > 0)
                {
                    // Entries are split at the first '*': "a.xml*Sales" gives template path
                    // "a.xml" and report name "Sales". A recent report takes precedence over a
                    // recent file.
                    _templatePath = (string)recentReports[0];
                    int pos = _templatePath.IndexOf("*");
                    _reportName = _templatePath.Substring(pos+1);
                    _templatePath = _templatePath.Substring(0, pos);
                    MainForm dlg = new MainForm(_sifPath, _templatePath, _reportName, false, false);
                    dlg.ShowDialog();
                }
                else // open the first recent file
                {
                    MainForm dlg = new MainForm(_sifPath, (string)recentFiles[0], null, false, false);
                    dlg.ShowDialog();
                }
            }
            else // open the first template file
            {
                // Reached whenever the recent file list is empty, even if recent reports exist.
                // The "*xml" pattern matches any name ending in xml, only the first returned file
                // is opened, and nothing opens if the folder has no match.
                string[] allfilesT = Directory.GetFiles(AppUtils.defaultTemplatePath, "*xml");
                if (allfilesT != null && allfilesT.Length > 0)
                {
                    MainForm dlg = new MainForm(_sifPath, allfilesT[0], null, false, false);
                    dlg.ShowDialog();
                }
            }

            if (File.Exists(AppDataSource.sifDataSource))
            {
                File.Delete(AppDataSource.sifDataSource);
            }
            AppDataSource.sifDataSource = null;
        }

        public static void StartPrintPreview(string _sifPath)
        {
            string _templatePath = null;
            string _reportName = null;

            ArrayList recentReports = AppSettings.LoadList(AppGlobal.recentReports);
            ArrayList cleanList = AppSettings.removeBadReports(recentReports);
            if (cleanList != null)
            {
                recentReports = cleanList;
            }
            if (recentReports.Count > 0)
            {
                _templatePath = (string)recentReports[0];
                int pos = _templatePath.IndexOf("*");
                _reportName = _templatePath.Substring(pos + 1);
                _templatePath = _templatePath.Substring(0, pos);
                // Passes true as the fourth MainForm argument, where the designer passes false.
                MainForm dlg = new MainForm(_sifPath, _templatePath, _reportName, true, false);
                dlg.ShowDialog();

                if (File.Exists(AppDataSource.sifDataSource))
                {
                    File.Delete(AppDataSource.sifDataSource);
                }
                AppDataSource.sifDataSource = null;
            }
            else
            {
                // With no usable recent report, the template picker runs instead and does its own
                // data-file cleanup. That is why the cleanup above sits only inside the other
                // branch.
                StartReportTemplate(_sifPath);
            }
        }
    }
}
