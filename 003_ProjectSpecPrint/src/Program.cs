/*
 * Reads the shared ini file from the common application data folder and checks that the temporary
 * print SIF file it names exists. It then stores the paths and the print mode in static AppUtils
 * and AppSifFile fields. The Printer Function value picks the start mode: "1" starts the report
 * template, "2" the print preview, and any other value, including a missing key, starts the report
 * designer. If either file is missing, a message box is shown and the program ends without opening
 * any form.
 */
using System;
using System.Windows.Forms;
using ProjectSpecPrint.Util;
using SifDataBase;

namespace ProjectSpecPrint
{
	static class Program
	{
		[STAThread]
		static void Main()
		{
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);

			// Get common folder path
			string strCommonFolder;
			// The ini file sits in a folder shared by every user on the machine rather than in a
			// per-user profile.
			strCommonFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

			// Get ini path
			AppUtils.IniFilePath = strCommonFolder + "\\LanleVel\\PSwin4.ini";

			// Load ini file
			if (System.IO.File.Exists(AppUtils.IniFilePath) == false)
			{
				AppUtils.MsgBox("Cannot find ini file: " + strCommonFolder + "\\LanleVel\\PSwin4.ini", "SpecPrint - File not exist");
				return;
			}
			clsIniFile ini = new clsIniFile(AppUtils.IniFilePath);

			// Every start mode below receives this path, so its existence is checked before any
			// branch runs.
			AppSifFile.TempPrintSif = ini.GetString("Printer", "TempPrintDocument", "");
			if (System.IO.File.Exists(AppSifFile.TempPrintSif) == false)
			{
				AppUtils.MsgBox("Cannot find sif file: " + AppSifFile.TempPrintSif, "SpecPrint - File not exist");
				return;
			}

			// Get report template folder
			AppUtils.defaultTemplatePath = ini.GetString("Printer", "XML Template Directory", "") + "\\";
			// A missing key yields "", which matches neither "1" nor "2" and so opens the
			// designer.
			AppUtils.PrintFunction = ini.GetString("Printer", "Function", "");
			if (AppUtils.PrintFunction == "1")
			{
				AppStart.StartReportTemplate(AppSifFile.TempPrintSif);
			}
			else if (AppUtils.PrintFunction == "2")
			{
				//產生列印預覽結果
				AppStart.StartPrintPreview(AppSifFile.TempPrintSif);
			}
			else
			{
				//產生報表設計以供使用者使用
				AppStart.StartReportDesigner(AppSifFile.TempPrintSif);
			}
		}//end of main
	}
}
