''' <summary>Each job of frmMain, run through the form's own controls and handlers.</summary>
Public Class FrmMainTests

    ''' <summary>
    ''' The setup writes one value to the new-location catalog pointer and one to the old-location
    ''' symbols pointer, so each text box shows that it reads the copy the test wrote; the only
    ''' marker present is betalocal.test.
    ''' </summary>
    <Fact>
    Public Sub Start_ShowsIniValuesLicencesAndMachineState()
        NewRoot()
        WritePrivateProfileString("PSCatalogsInstalledINI", "Path", "C:\Cats", path_progdata & "\LanleVel\PSInstalledPointer.ini")
        WritePrivateProfileString("LanbenexSymbols", "Path", "C:\OldSyms", path_windir & "\PSSymbolsPointer.ini")
        Touch(path_notify & "\betalocal.test")
        Using frm = ShowForm()
            Assert.Equal("C:\Cats", frm.txtCats.Text)
            Assert.Equal("C:\OldSyms", frm.txtSyms.Text)
            Assert.Equal(path_progdata & "\LanleVel\Data\Catalogs", frm.txtSymCats.Text)
            Assert.Equal("", frm.txtR22.Text)
            ' Fourteen rows, one for each licence file mod_General names; 301.cfg was not created,
            ' so row 0 offers Add.
            Assert.Equal(14, frm.DataGridView1.Rows.Count)
            Assert.Equal("Add", frm.DataGridView1.Rows(0).Cells(3).Value)
            Assert.True(frm.rdoBetaLocal.Checked)
            ' The new root has no RSA folder and the fixture sets EnableLUA to 1; the expected
            ' button states go with that setup.
            Assert.False(frm.btnDelRSA.Enabled)
            Assert.True(frm.btnUAC.Enabled)
            Assert.Equal("FAILED", frm.Label11.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Clearing txtR22 and then pressing a different release's default button is enough for the R22
    ''' section to leave the new pointer file.
    ''' </summary>
    <Fact>
    Public Sub IniPointers_DefaultWritesBothCopies_ClearedRBoxDeletesItsSection()
        NewRoot()
        Dim newIni = path_progdata & "\LanleVel\PSSymbolsPointer.ini"
        WritePrivateProfileString("ProgramFiles2018", "Path", "C:\R22", newIni)
        Using frm = ShowForm()
            Assert.Equal("C:\R22", frm.txtR22.Text)
            frm.txtR22.Text = ""
            frm.btnR21Default.PerformClick()
            frm.btnSymDefault.PerformClick()
        End Using
        Dim syms = path_progdata & "\LanleVel\Data\Symbols"
        ' The symbols default lands in both pointer copies under the same section and key.
        Assert.Equal(syms, ReadINI(newIni, "LanbenexSymbols", "PATH", ""))
        Assert.Equal(syms, ReadINI(path_windir & "\PSSymbolsPointer.ini", "LanbenexSymbols", "PATH", ""))
        Assert.Equal(path_progfiles86 & "\LanleVel\ProjectSymbols\R21", ReadINI(newIni, "ProgramFiles2017", "PATH", ""))
        ' The "none" fallback shows the key is gone, and the text check shows the header went too,
        ' which in WritePrivateProfileString only a Nothing key does.
        Assert.Equal("none", ReadINI(newIni, "ProgramFiles2018", "PATH", "none"))
        Assert.DoesNotContain("ProgramFiles2018", IO.File.ReadAllText(newIni))
    End Sub

    ''' <summary>
    ''' Two catalog folders each get a CATSETUP.INI; a third folder gets none.
    ''' </summary>
    <Fact>
    Public Sub BuildIni_NumbersFoldersAddsSuffixMapsSymbolNamesAndSkipsSevenCharacterFolders()
        NewRoot()
        Dim setup = Sub(folder As String, name As String)
                        Dim f = path_cat & "\" & folder & "\CATSETUP.INI"
                        WritePrivateProfileString("Manufacturers", "1", name, f)
                        WritePrivateProfileString(name & " SETUP INFO", "Date", "2015-03-01", f)
                        WritePrivateProfileString(name & " UPDATE CATALOGS", "NUMENTRIES", "1", f)
                        WritePrivateProfileString(name & " UPDATE CATALOGS", "1", "UPD" & folder, f)
                    End Sub
        ' ABC1503 has seven characters and a Date of 2015-03-01; its entries below gain the suffix
        ' 2015_03 from that date, while STC keeps its plain name.
        setup("ABC1503", "ACME")
        setup("STC", "STEELCASE USA")
        ' EMPTY has no CATSETUP.INI, so NUMENTRIES stays 2 rather than 3.
        IO.Directory.CreateDirectory(path_cat & "\EMPTY")
        Dim cats = path_cat & "\PSCatalogsInstalled.ini"
        Dim syms = path_cat & "\PSSymbolsInstalled.ini"
        ' Each of the two button presses ends in one dialog, answered OK.
        Using frm = ShowForm(), answer As New DialogAnswer(DialogResult.OK)
            frm.Button1.PerformClick()
            frm.Button2.PerformClick()
            Assert.Equal(2, answer.Count)
        End Using
        Assert.Equal("2", ReadINI(cats, "Installed Manufacturers", "NUMENTRIES", ""))
        Dim names = {ReadINI(cats, "Installed Manufacturers", "1", ""), ReadINI(cats, "Installed Manufacturers", "2", "")}
        Assert.Contains("ACME 2015_03", names)
        Assert.Contains("STEELCASE USA", names)
        ' The suffixed section keeps the folder name under MFG and lists its update catalog with
        ' the same suffix; that catalog's own section points back to the suffixed name.
        Assert.Equal("ABC1503", ReadINI(cats, "ACME 2015_03", "MFG", ""))
        Assert.Equal("UPDABC1503 2015_03", ReadINI(cats, "ACME 2015_03", "1", ""))
        Assert.Equal("ACME 2015_03", ReadINI(cats, "UPDABC1503 2015_03", "MFG", ""))
        ' The symbols list holds only STC, leaving out the seven-character ABC1503, and STEELCASE
        ' USA is cut to STEELCASE, which also names its section.
        Assert.Equal("1", ReadINI(syms, "Installed Manufacturers", "NUMENTRIES", ""))
        Assert.Equal("STEELCASE", ReadINI(syms, "Installed Manufacturers", "1", ""))
        Assert.Equal("STC", ReadINI(syms, "STEELCASE", "MFG", ""))
    End Sub

    ''' <summary>
    ''' At most one marker is left in ProjectNotify: beta creates beta.test, beta-local swaps it for
    ''' betalocal.test, and normal removes both.
    ''' </summary>
    <Fact>
    Public Sub BetaButtons_SwitchTheMarkerFiles()
        NewRoot()
        Dim beta = path_notify & "\beta.test", local = path_notify & "\betalocal.test"
        Using frm = ShowForm()
            frm.rdoBeta.PerformClick()
            Assert.True(IO.File.Exists(beta))
            frm.rdoBetaLocal.PerformClick()
            Assert.True(IO.File.Exists(local))
            Assert.False(IO.File.Exists(beta))
            frm.rdoNormal.PerformClick()
            Assert.False(IO.File.Exists(local) Or IO.File.Exists(beta))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteRsa_RemovesTheFolder()
        NewRoot()
        ' A file under MachineKeys makes the tree non-empty, so the folder goes only if its whole
        ' tree is removed.
        Touch(path_rsa & "\MachineKeys\key")
        Using frm = ShowForm()
            frm.btnDelRSA.PerformClick()
        End Using
        Assert.False(IO.Directory.Exists(path_rsa))
    End Sub

    ''' <summary>
    ''' Row 0 is 301.cfg and row 1 is 250.cfg; pmAccess.CheckAccessCodeVB returns False here, so Add
    ''' leaves no file behind.
    ''' </summary>
    <Fact>
    Public Sub LicenceGrid_RemoveDeletesTheFile_AddIsRefused()
        NewRoot()
        Touch(path_spec_code)
        Using frm = ShowForm()
            Assert.Equal("Remove", frm.DataGridView1.Rows(0).Cells(3).Value)
            ' A cell-content click has no PerformClick, so Raise invokes the private handler
            ' directly; column 3 is the action cell.
            Raise(frm, "DataGridView1_CellContentClick", New DataGridViewCellEventArgs(3, 0))
            Assert.False(IO.File.Exists(path_spec_code))
            Assert.Equal("Add", frm.DataGridView1.Rows(0).Cells(3).Value)
            Raise(frm, "DataGridView1_CellContentClick", New DataGridViewCellEventArgs(3, 1))
            Assert.False(IO.File.Exists(path_sym_code))
            Assert.Equal("Add", frm.DataGridView1.Rows(1).Cells(3).Value)
        End Using
    End Sub

    <Fact>
    Public Sub SoftwareFileChecker_ListsEachFile_FailingRowsMaroon()
        NewRoot()
        Touch(path_pswin4)
        Touch(path_sym_code)
        ' Another program holds 250.cfg open and lets no one write to it.
        Using frm = ShowForm(), lock As New IO.FileStream(path_sym_code, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            frm.TabControl1.SelectedTab = frm.TabPage3
            ' Selecting TabPage3 fills DataGridView2, and the new-row placeholder is dropped
            ' before the 31 file rows are counted.
            Dim rows = frm.DataGridView2.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToList()
            Assert.Equal(31, rows.Count)
            Dim ok = rows.Single(Function(r) r.Cells(0).Value = path_pswin4)
            ' PSwin4.ini exists and opens for writing, so both checks read True and the row keeps
            ' its normal colour.
            Assert.Equal({"True", "True"}, {ok.Cells(1).Value, ok.Cells(2).Value})
            Assert.NotEqual(Drawing.Color.Maroon, ok.DefaultCellStyle.BackColor)
            Dim missing = rows.Single(Function(r) r.Cells(0).Value = path_spec_code)
            ' 301.cfg was never created: the existence column reads False and the row turns
            ' maroon.
            Assert.Equal("False", missing.Cells(1).Value)
            Assert.Equal(Drawing.Color.Maroon, missing.DefaultCellStyle.BackColor)
            Dim held = rows.Single(Function(r) r.Cells(0).Value = path_sym_code)
            ' The open stream shares only Read, so a write open like the one CheckPerm.HasAccess
            ' tries fails, even though the file exists.
            Assert.Equal({"True", "False"}, {held.Cells(1).Value, held.Cells(2).Value})
        End Using
    End Sub

    <Fact>
    Public Sub DataPermissionChecker_ScansCatalogSupportAndSymbolFiles()
        NewRoot()
        ' One file in each scanned tree; the catalog file sits in a manufacturer subfolder.
        Touch(path_cadcat & "\ACME\ACME.cat")
        Touch(path_mfgsup & "\acme.mfg")
        Touch(path_syms & "\acme.dwg")
        Using frm = ShowForm(), answer As New DialogAnswer(DialogResult.Yes)
            Scan(frm)
            Dim table As DataTable = frm.DataGridView3.DataSource
            ' One row per file, all writable, in the order catalogs, support files, symbols.
            Assert.Equal(3, table.Rows.Count)
            Assert.All(table.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("True", r("Writable")))
            Assert.Equal({"ACME.cat", "acme.mfg", "acme.dwg"}, table.Rows.Cast(Of DataRow).Select(Function(r) IO.Path.GetFileName(r("Location"))))
            ' A missing folder ends the next scan, and its error is shown after the question.
            IO.Directory.Delete(path_syms, True)
            Scan(frm)
            ' Three dialogs: one question for each of the two scans plus the single error.
            Assert.Equal(3, answer.Count)
        End Using
    End Sub

    <Fact>
    Public Sub DataPermissionChecker_TabReselectedDuringAScan_ScanGoesOn()
        Dim root = NewRoot()
        IO.Directory.CreateDirectory(path_mfgsup)
        IO.Directory.CreateDirectory(path_syms)
        ' Enough catalog files that the scan is still running when the tab is selected again.
        For i = 1 To 10000
            ' i Mod 100 spreads the 10000 files over MFG0 to MFG99, 100 per folder.
            Touch(path_cadcat & "\MFG" & i Mod 100 & "\" & i & ".cat")
        Next
        Using frm = ShowForm(), answer As New DialogAnswer(DialogResult.Yes)
            frm.TabControl1.SelectedTab = frm.TabPage4
            ' Scan selects the tab again while the first scan may still be running.
            Scan(frm)
            ' All 10000 files appear exactly once.
            Assert.Equal(10000, CType(frm.DataGridView3.DataSource, DataTable).Rows.Count)
        End Using
        IO.Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub AddAutoCadPaths_FromTheFormsPointers_AddsFoldersTrustedPathsAndLoaderOnce_PanelPathsChangeNothing()
        NewRoot()
        Dim r20 = "SOFTWARE\Autodesk\AutoCAD\R20.0\ACAD-E001:409", r22 = "SOFTWARE\Autodesk\AutoCAD\R22.0\ACAD-1001:409"
        Dim profiles = {r20 & "\Profiles\<<Unnamed Profile>>", r20 & "\Profiles\Second", r22 & "\Profiles\<<Unnamed Profile>>"}
        ' R21 is installed for the machine, but this user has never started it: no Profiles key.
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Autodesk\AutoCAD\R21.0\ACAD-0001:409").Close()
        For Each profile In profiles
            ' The machine key is the profile path cut before \Profiles, so both R20 profiles share
            ' one release key.
            Registry.LocalMachine.CreateSubKey(profile.Remove(profile.IndexOf("\Profiles"))).Close()
            Using general = Registry.CurrentUser.CreateSubKey(profile & "\General"), variables = Registry.CurrentUser.CreateSubKey(profile & "\Variables")
                general.SetValue("ACAD", "C:\Support;")
                variables.SetValue("TRUSTEDPATHS", "C:\Trusted")
            End Using
        Next
        Using frm = ShowForm(), answer As New DialogAnswer(DialogResult.OK)
            ' The default buttons fill the R20 and R22 boxes; add is pressed twice to show that
            ' nothing is added a second time.
            frm.btnR20Default.PerformClick()
            frm.btnR22Default.PerformClick()
            frm.btnAddPaths.PerformClick()
            frm.btnAddPaths.PerformClick()
            frm.btnAddPanel.PerformClick()
            Assert.Equal(0, cls_ACADPath.Detect())
            Assert.Equal(3, answer.Count)
            ' R21 reads False despite its machine key, since no user profile exists for it.
            Assert.True(cls_ACADPath.R20 And cls_ACADPath.R22 And Not cls_ACADPath.R21)
        End Using
        ' Read the keys under the names the program opens them by: Mono keeps one handle a name.
        Dim key = Function(name As String) Registry.CurrentUser.OpenSubKey(name.Replace("\", "\\"))
        Dim symbols = path_progfiles86 & "\LanleVel\ProjectSymbols\"
        For Each profile In profiles
            Dim release = If(profile.StartsWith(r20), "R20", "R22")
            ' ACAD gains its release's symbols folder once, even after two add presses.
            Assert.Equal("C:\Support;" & symbols & release & ";", key(profile & "\General").GetValue("ACAD"))
            ' Only R20 gets trusted paths; Mono's Path.GetDirectoryName answers with "/" separators.
            Assert.Equal(If(release = "R20", "C:\Trusted;" & path_progfiles86 & "\LanleVel\...", "C:\Trusted").Replace("/", "\"),
                         key(profile & "\Variables").GetValue("TRUSTEDPATHS").Replace("/", "\"))
        Next
        ' The loader entry sits under the release key rather than a profile, and its ARX file name
        ' carries the release number.
        Dim app = key(r20 & "\Applications\PSPlace")
        Assert.Equal("PSPLACE", app.GetValue("DESCRIPTION"))
        Assert.Equal(2, app.GetValue("LOADCTRLS"))
        Assert.Equal(symbols & "R20\PSPlace20x64.arx", app.GetValue("LOADER"))
        Assert.Equal(symbols & "R22\PSPlace22x64.arx", key(r22 & "\Applications\PSPlace").GetValue("LOADER"))
    End Sub

    <Fact>
    Public Sub UacButton_StartsTheSettingsProgram_FormStaysOpen()
        NewRoot()
        Using frm = ShowForm()
            frm.btnUAC.PerformClick()
            ' The UAC button starts a separate program, and the form stays shown.
            Assert.True(frm.Visible)
        End Using
    End Sub

End Class
