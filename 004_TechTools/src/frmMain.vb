' Runs a maintenance window for a desktop program's install: it reads folder pointers from INI
' files into text boxes and writes them back to two INI copies, lists license code files with Add
' or Remove actions, toggles machine-wide debug environment variables and beta marker files, tests
' TCP reachability of three hosts, and checks whether known files and whole data folders are
' writable. Load runs refreshbtn, inipaths and chkweb in that order, while the file and data
' checkers run only when their tabs are selected. The data scan runs on BackgroundWorker1 and
' fills the shared allfiles table, which RunWorkerCompleted binds to the third grid. Both write
' checkers share chkfilewrite, which combines the read-only flag with a CheckPerm test for the
' generic write mask.
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Public Class frmMain

#Region "Check Permissions"
    'Check Permission
    Public Enum FileAccessType As Integer
        ''' <summary>
        ''' Bit values follow the Win32 file access-right masks and are combined with Or below;
        ''' chkfilewrite passes FILE_GENERIC_WRITE to CheckPerm as its AccessMask.
        ''' </summary>
        DELETE = &H10000
        '''<summary>
        ''' The right to read the information in the file's security descriptor, not including the information in the SACL.
        '''</summary>
        READ_CONTROL = &H20000
        '''<summary>
        ''' The right to modify the DACL in the file's security descriptor.
        '''</summary>
        WRITE_DAC = &H40000
        '''<summary>
        ''' The right to change the owner in the file's security descriptor.
        '''</summary>
        WRITE_OWNER = &H80000
        '''<summary>
        ''' The right to use the file handle in any of the wait functions.
        '''</summary>
        SYNCHRONIZE = &H100000
        '''<summary>
        ''' Combines DELETE, READ_CONTROL, WRITE_DAC, WRITE_OWNER, and SYNCHRONIZE access 
        '''</summary>
        STANDARD_RIGHTS_REQUIRED = &HF0000
        '''<summary>
        ''' Currently defined to equal READ_CONTROL 
        '''</summary>
        STANDARD_RIGHTS_READ = READ_CONTROL
        '''<summary>
        ''' Currently defined to equal READ_CONTROL 
        '''</summary>
        STANDARD_RIGHTS_WRITE = READ_CONTROL
        '''<summary>
        ''' Currently defined to equal READ_CONTROL 
        '''</summary>
        STANDARD_RIGHTS_EXECUTE = READ_CONTROL
        '''<summary>
        ''' Combines DELETE, READ_CONTROL, WRITE_DAC, WRITE_OWNER, and SYNCHRONIZE access.
        '''</summary>
        STANDARD_RIGHTS_ALL = &H1F0000
        ''' <summary>
        ''' The low 16 bits hold the object-specific rights, and every FILE_* value below falls
        ''' inside this range.
        ''' </summary>
        SPECIFIC_RIGHTS_ALL = &HFFFF
        ''' <summary>
        ''' AccessSystemSecurity is a process-state flag to modify or retrieve audit-control and other audit-related properties of an object. 
        ''' </summary>
        ''' <remarks>This value is current process-state flag, not an object permission.
        ''' </remarks>
        ACCESS_SYSTEM_SECURITY = &H1000000
        ''' <summary>
        ''' Maximum allowed
        ''' </summary>
        MAXIMUM_ALLOWED = &H2000000
        '''<summary>
        ''' For a file object, the right to read the corresponding file data.
        '''</summary>
        FILE_READ_DATA = &H1
        ''' <summary>
        ''' For a file object, the right to write data to the file. For a 
        ''' directory object, the right to create a file in the directory (FILE_ADD_FILE).
        ''' </summary>
        FILE_WRITE_DATA = &H2
        ''' <summary>
        ''' For a file object, the right to append data to the file. (For local files.)
        ''' For a directory object, the right to create a subdirectory (FILE_ADD_SUBDIRECTORY).
        ''' </summary>
        FILE_APPEND_DATA = &H4
        ''' <summary>
        ''' For a file object, the right to read extended attributes.
        ''' </summary>
        FILE_READ_EA = &H8
        ''' <summary>
        ''' For a file object, the right to write extended attributes.
        ''' </summary>
        FILE_WRITE_EA = &H10
        ''' <summary>
        '''For a file, the right to execute a file.
        '''For a directory, the right to traverse the directory.
        ''' </summary>
        FILE_EXECUTE = &H20
        ''' <summary>
        ''' The right to read file attributes.
        ''' </summary>
        FILE_READ_ATTRIBUTES = &H80
        ''' <summary>
        ''' The right to write file attributes.
        ''' </summary>
        FILE_WRITE_ATTRIBUTES = &H100

        ''' <summary>
        ''' &amp;HF0000 Or &amp;H100000 Or &amp;H1FF gives &amp;H1F01FF: every standard right plus
        ''' all low specific bits from &amp;H1 up to &amp;H100.
        ''' </summary>
        FILE_ALL_ACCESS = STANDARD_RIGHTS_REQUIRED Or SYNCHRONIZE Or &H1FF


        ''' <summary>
        ''' Works out to &amp;H120089: read data, read EA, read attributes, READ_CONTROL and
        ''' SYNCHRONIZE.
        ''' </summary>
        FILE_GENERIC_READ = FILE_READ_DATA Or FILE_READ_ATTRIBUTES Or FILE_READ_EA Or STANDARD_RIGHTS_READ Or SYNCHRONIZE

        ''' <summary>
        ''' Works out to &amp;H120116: write data, append, write EA, write attributes, READ_CONTROL
        ''' and SYNCHRONIZE.
        ''' </summary>
        FILE_GENERIC_WRITE = FILE_WRITE_DATA Or FILE_WRITE_ATTRIBUTES Or FILE_WRITE_EA Or FILE_APPEND_DATA Or STANDARD_RIGHTS_WRITE Or SYNCHRONIZE

        ''' <summary>
        ''' Works out to &amp;H1200A0: execute, read attributes, READ_CONTROL and SYNCHRONIZE.
        ''' </summary>
        FILE_GENERIC_EXECUTE = FILE_READ_ATTRIBUTES Or FILE_EXECUTE Or STANDARD_RIGHTS_EXECUTE Or SYNCHRONIZE

    End Enum
#End Region

#Region "Form Events"
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' DoWork resets ToolStripProgressBar1.Value through Invoke, so the worker thread writes
        ' no control itself.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        ' refreshbtn sets the debug checkboxes, license grid, folder buttons and beta radios
        ' before inipaths fills the pointer boxes. chkweb runs last, and each unreachable host
        ' holds up the form until its TCP connect attempt fails.
        refreshbtn()
        inipaths()
        chkweb()
    End Sub
#End Region

#Region "Web Access"
    ''' <summary>
    ''' Fills the nine pointer text boxes from the two pointer INI files. It prefers the ProgramData
    ''' copies and falls back, file by file, to the Windows-folder copies when a ProgramData file is
    ''' missing.
    ''' </summary>
    Sub inipaths()
        Dim myinipath As String = path_progdata & "\LanleVel\PSInstalledPointer.ini"      'new ini locations
        Dim myinipath2 As String = path_progdata & "\LanleVel\PSSymbolsPointer.ini"

        Dim cats, symbcats, mfgsup, syms, r22, r21, r20, r18, r19 As String

        'If we can't find ini in new location look in old locations
        If IO.File.Exists(myinipath) = False Then
            ' The fallback is decided separately for each file, so the installed pointer can come
            ' from one location and the symbols pointer from the other.
            myinipath = path_windir & "\PSInstalledPointer.ini"
        End If
        If IO.File.Exists(myinipath2) = False Then
            myinipath2 = path_windir & "\PSSymbolsPointer.ini"
        End If

        ' The fourth argument supplies the standard ProgramData folder as ReadINI's default, so
        ' the four data boxes show it when nothing is configured.
        cats = ReadINI(myinipath, "PSCatalogsInstalledINI", "PATH", path_progdata & "\LanleVel\Data\Catalogs")
        symbcats = ReadINI(myinipath2, "PSCatalogsInstalledINI", "PATH", path_progdata & "\LanleVel\Data\Catalogs")
        mfgsup = ReadINI(myinipath2, "MfgSupportFiles", "PATH", path_progdata & "\LanleVel\Data\MfgSupportFiles")
        syms = ReadINI(myinipath2, "LanbenexSymbols", "PATH", path_progdata & "\LanleVel\Data\Symbols")

        ' The release-path sections default to an empty string, and inisave treats an empty box as
        ' a request to delete that section.
        r22 = ReadINI(myinipath2, "ProgramFiles2018", "PATH", "")
        r21 = ReadINI(myinipath2, "ProgramFiles2017", "PATH", "")
        r20 = ReadINI(myinipath2, "ProgramFiles2015", "PATH", "")
        r18 = ReadINI(myinipath2, "ProgramFiles2010", "PATH", "")
        r19 = ReadINI(myinipath2, "ProgramFiles2013", "PATH", "")

        ' From here on the boxes hold these values; inisave reads them back from the boxes, not
        ' from the INI files.
        txtCats.Text = cats
        txtSymCats.Text = symbcats
        txtMFGSupport.Text = mfgsup
        txtSyms.Text = syms
        txtR22.Text = r22
        txtR21.Text = r21
        txtR20.Text = r20
        txtR18.Text = r18
        txtR19.Text = r19


    End Sub
    ''' <summary>
    ''' A label changes only on failure, so a reachable host keeps the label's designer text. The
    ''' three checks run one after another on the UI thread.
    ''' </summary>
    Sub chkweb()        'Check web servers
        If CheckInternet("www.catalogvendor.example", 80) = False Then
            Label11.ForeColor = Color.Maroon
            Label11.Text = "FAILED"
        End If
        If CheckInternet("remote.catalogvendor.example", 80) = False Then
            Label12.ForeColor = Color.Maroon
            Label12.Text = "FAILED"
        End If
        If CheckInternet("s3.amazonaws.com", 443) = False Then
            Label13.ForeColor = Color.Maroon
            Label13.Text = "FAILED"
        End If
    End Sub

    ''' <summary>
    ''' Reachability means only a completed TCP connect to host and port; no request is sent. Any
    ''' exception, from name resolution through refusal to timeout, yields False.
    ''' </summary>
    Function CheckInternet(ByVal url As String, ByVal port As Integer) As Boolean
        Try
            Dim tcpClient As New Net.Sockets.TcpClient()
            tcpClient.Connect(url, port)
            tcpClient.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "General"

#Region "Refresh"
    ''' <summary>
    ''' Re-reads the debug flags, licenses, folder buttons and beta mode, but not the INI pointer
    ''' boxes.
    ''' </summary>
    Private Sub RefreshToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshToolStripMenuItem.Click
        refreshbtn()
    End Sub

    Sub refreshbtn()     'Check Debug Modes and folders
        Try
            ' A variable that CBool can't convert throws, and the empty Catch then leaves the
            ' checkbox as it was. When the checked state does change, the CheckStateChanged
            ' handler below runs and writes the machine variable back, either as "1" or removed.
            chkSpecDebug.Checked = CBool(Environment.GetEnvironmentVariable("PROJECTSPEC_DEBUG_MODE", EnvironmentVariableTarget.Machine))
        Catch
        End Try
        Try
            chkPMAccessDebug.Checked = CBool(Environment.GetEnvironmentVariable("PMACCESS_DEBUG_MODE", EnvironmentVariableTarget.Machine))
        Catch
        End Try
        Try
            chkCatReaderDebug.Checked = CBool(Environment.GetEnvironmentVariable("CATALOGREADER_DEBUG_MODE", EnvironmentVariableTarget.Machine))
        Catch
        End Try
        ChkLic()
        ' These buttons are enabled only while their target folders exist.
        btnDelRSA.Enabled = IO.Directory.Exists(path_rsa)
        btnVirtStore.Enabled = IO.Directory.Exists(path_virtstore)

        ' beta.test wins when both marker files exist; with neither present, normal mode is
        ' selected.
        If IO.File.Exists(path_notify & "\beta.test") Then
            rdoBeta.Checked = True
        ElseIf IO.File.Exists(path_notify & "\betalocal.test") Then
            rdoBetaLocal.Checked = True
        Else
            rdoNormal.Checked = True
        End If
        ' The UAC settings button is enabled only while CheckUAC reports UAC on.
        btnUAC.Enabled = CheckUAC()
    End Sub

#End Region

#Region "PM Licenses"

    ''' <summary>
    ''' Rebuilds DataGridView1 with one row per licensed product: code, display name, license file
    ''' path and the action offered, which is Remove when the file exists and Add otherwise.
    ''' </summary>
    Sub ChkLic()        'Check the PM license files and add or remove
        ' The three arrays are parallel, and index i of each describes the same product. An entry
        ' added or removed in one must be added or removed at the same position in the other two.
        Dim mySWArray = {"ProjectSpec", "ProjectSymbols for AutoCAD", "ProjectWorkspace", "Haworth Enhanced Premise Toolpak",
                         "Haworth Unigroup Too Toolpak", "Haworth Compose Toolpak", "Teknion Toolpak",
                         "AIS Matrix Toolpak", "Allsteel Align Toolpak", "Allsteel Terrace 2.6 Toolpak",
                         "Allsteel Terrace 3.4 Toolpak", "TeamPick for TeamDesign", "Trendway Contrada Toolpak", "HON Abound Toolpak"}
        Dim myPassArray = {"301", "250", "402", _
                           "401", "404", "406", "425", _
                           "413", "407", "412", "411", "311", "405", "415"}
        Dim myLicPath = {path_spec_code, path_sym_code, path_ws_code, _
                         path_hw_code, path_u2_code, path_hc_code, path_tek_code, _
                         path_ais_code, path_aa_code, path_hn26_code, path_hn_code, path_team_code, path_tc_code, path_hon_code}

        DataGridView1.Rows.Clear()
        ' The loop runs over mySWArray's count, so myPassArray and myLicPath must be at least as
        ' long.
        For arrVar = 0 To mySWArray.Count - 1
            If System.IO.File.Exists(myLicPath(arrVar)) Then
                DataGridView1.Rows.Add(myPassArray(arrVar), mySWArray(arrVar), myLicPath(arrVar), "Remove")
            Else
                DataGridView1.Rows.Add(myPassArray(arrVar), mySWArray(arrVar), myLicPath(arrVar), "Add")
            End If

        Next
    End Sub
    ''' <summary>
    ''' Only column 3 holds the action text written by ChkLic. Clicks on other columns read the row
    ''' and then do nothing.
    ''' </summary>
    Private Sub DataGridView1_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        ' Cells are read by position 0 to 3, matching the order in which ChkLic adds them.
        Dim sPass As String = DataGridView1.Rows(e.RowIndex).Cells(0).Value
        Dim sSW As String = DataGridView1.Rows(e.RowIndex).Cells(1).Value
        Dim sPath As String = DataGridView1.Rows(e.RowIndex).Cells(2).Value
        Dim sVer As String = DataGridView1.Rows(e.RowIndex).Cells(3).Value
        If e.ColumnIndex = 3 Then
            ' Remove deletes the license file. The grid is rebuilt only when Delfile returns True,
            ' so a failed delete leaves the row as it was.
            If sVer = "Remove" Then
                If Delfile(sPath) Then
                    ChkLic()
                End If

            Else
                ' Add passes the product name and its numeric code to pmAccess.CheckAccessCodeVB,
                ' so "301" becomes 301. The grid refreshes only when that call returns True.
                If pmAccess.CheckAccessCodeVB(sSW, CInt(sPass)) = True Then
                    ChkLic()
                End If
            End If
        End If
    End Sub
#End Region

#Region "Debug Modes"
    Private Sub btnUAC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUAC.Click
        ' Opens the Windows UAC settings dialog.
        Process.Start("UserAccountControlSettings.exe")

    End Sub

    ''' <summary>
    ''' Reads EnableLUA from the system policies key. A missing value defaults to 1, so UAC counts
    ''' as enabled unless the value is present and zero.
    ''' </summary>
    Function CheckUAC() As Boolean        'Check is UAC is enabled
        Try
            Dim oReg As Microsoft.Win32.RegistryKey
            ' The key is opened read-only. Any failure to read it is shown in a message box and
            ' treated as UAC off.
            oReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System", False)
            Dim Enabled As Boolean = CBool(oReg.GetValue("EnableLUA", 1))
            oReg.Close()
            If Enabled = True Then
                Return True
            End If
            Return False
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Checking sets the machine-level variable to "1", which refreshbtn's CBool later reads as
    ''' True. Unchecking passes Nothing, which removes the variable. Writing machine-level variables
    ''' needs administrator rights.
    ''' </summary>
    Private Sub chkSpecDebug_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSpecDebug.CheckStateChanged
        If chkSpecDebug.CheckState = CheckState.Checked Then
            System.Environment.SetEnvironmentVariable("PROJECTSPEC_DEBUG_MODE", "1", EnvironmentVariableTarget.Machine)
        Else
            System.Environment.SetEnvironmentVariable("PROJECTSPEC_DEBUG_MODE", Nothing, EnvironmentVariableTarget.Machine)
        End If
    End Sub

    ''' <summary>
    ''' Same set-or-remove pattern as chkSpecDebug, applied to PMACCESS_DEBUG_MODE.
    ''' </summary>
    Private Sub chkPMAccessDebug_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPMAccessDebug.CheckStateChanged
        If chkPMAccessDebug.CheckState = CheckState.Checked Then
            System.Environment.SetEnvironmentVariable("PMACCESS_DEBUG_MODE", "1", EnvironmentVariableTarget.Machine)
        Else
            System.Environment.SetEnvironmentVariable("PMACCESS_DEBUG_MODE", Nothing, EnvironmentVariableTarget.Machine)
        End If
    End Sub

    ''' <summary>
    ''' Same set-or-remove pattern as chkSpecDebug, applied to CATALOGREADER_DEBUG_MODE.
    ''' </summary>
    Private Sub chkCatReaderDebug_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCatReaderDebug.CheckStateChanged
        If chkCatReaderDebug.CheckState = CheckState.Checked Then
            System.Environment.SetEnvironmentVariable("CATALOGREADER_DEBUG_MODE", "1", EnvironmentVariableTarget.Machine)
        Else
            System.Environment.SetEnvironmentVariable("CATALOGREADER_DEBUG_MODE", Nothing, EnvironmentVariableTarget.Machine)
        End If
    End Sub
#End Region

#Region "Delete RSA and All Codes and Load Custom Templates"
    ''' <summary>
    ''' Deletes the folder at path_rsa; refreshbtn enables this button only when that folder exists.
    ''' </summary>
    Private Sub btnDelRSA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelRSA.Click
        Delfolder(path_rsa)
    End Sub

    ''' <summary>
    ''' After a Yes answer, deletes every .cfg file directly inside the program's ProgramData
    ''' folder, one Delfile call per file. Subfolders are not searched.
    ''' </summary>
    Private Sub btnDelAllCodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' MsgBox returns the button pressed, and anything other than Yes leaves the files alone.
        Dim mfm As Integer = MsgBox("Are you sure you want to delete ALL codes?", vbCritical + vbYesNo + vbQuestion)
        If mfm = vbYes Then
            Dim dirCfgFiles As New System.IO.DirectoryInfo(path_progdata & "\LanleVel")
            Dim locallist As System.IO.FileInfo() = dirCfgFiles.GetFiles("*.cfg")
            Dim localfile As System.IO.FileInfo
            For Each localfile In locallist
                Delfile(localfile.FullName)
            Next
        End If
    End Sub

#End Region

#End Region

#Region "Software Search"

#Region "Add AutoCAD Paths"
    ''' <summary>
    ''' The wait cursor covers the cls_ACADPath call, and the message appears only after that call
    ''' returns.
    ''' </summary>
    Private Sub btnAddPaths_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPaths.Click
        Me.Cursor = Cursors.WaitCursor
        cls_ACADPath.AddSearchPath()
        Me.Cursor = Cursors.Default
        MsgBox("You may now open AutoCAD.", MsgBoxStyle.Information, "Finished")
    End Sub

    Private Sub btnAddPanel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPanel.Click
        Me.Cursor = Cursors.WaitCursor
        cls_ACADPath.AddPanelPath()
        Me.Cursor = Cursors.Default
        MsgBox("You may now open AutoCAD.", MsgBoxStyle.Information, "Finished")
    End Sub
#End Region

#Region "File Checker"
    ''' <summary>
    ''' Filled by SWFileChkrGrid each time the file-checker tab is shown; it holds the path strings
    ''' listed in DataGridView2.
    ''' </summary>
    Public myfilearray As ArrayList
    Public mycodes As DataTable
    ''' <summary>
    ''' Rebuilds DataGridView2 with one row per known pointer, code, INI and settings file. Each row
    ''' shows the path, whether the file exists, and whether chkfilewrite judges it writable.
    ''' </summary>
    Sub SWFileChkrGrid()        'Populate the files in the grid

        ' A new list is made on every call, so entries never pile up across tab visits.
        myfilearray = New ArrayList

        With myfilearray
            .Add(path_catpointer1)
            .Add(path_catpointer2)
            .Add(path_sympointer1)
            .Add(path_sympointer2)
            .Add(path_spec_code)
            .Add(path_sym_code)
            .Add(path_ws_code)
            .Add(path_hw_code)
            .Add(path_u2_code)
            .Add(path_hc_code)
            .Add(path_tek_code)
            .Add(path_ais_code)
            .Add(path_aa_code)
            .Add(path_hn26_code)
            .Add(path_hn_code)
            .Add(path_team_code)
            .Add(path_tc_code)
            .Add(path_hon_code)
            ' Both installed-list INIs sit in path_cat, and these are the files that BuildINI
            ' regenerates.
            .Add(path_cat & "\PSCatalogsInstalled.ini")
            .Add(path_cat & "\PSSymbolsInstalled.ini")
            .Add(path_pswin4)
            .Add(path_psplacea)
            .Add(path_psplacea2)
            .Add(path_recent)
            .Add(path_recent2)
            .Add(path_catact)
            .Add(path_symact)
            .Add(path_catact2)
            .Add(path_symact2)
            .Add(path_print)
            .Add(path_pmver)

        End With

        DataGridView2.Rows.Clear()
        For Each file As String In myfilearray
            ' Both flags are kept as the strings "True" and "False" because SetValues writes them
            ' straight into the grid cells.
            Dim chkreadfile As String = CStr(False)
            Dim chkwritefile As String = CStr(False)
            Try
                ' The read column records only existence: File.Exists returns False for missing or
                ' inaccessible paths rather than throwing.
                If System.IO.File.Exists(file) Then
                    chkreadfile = CStr(True)
                End If
            Catch
            End Try
            ' The write check runs for every path, whether or not the file exists.
            chkwritefile = CStr(chkfilewrite(file))

            Dim nRows As New DataGridViewRow
            nRows.CreateCells(DataGridView2)

            nRows.SetValues(file, chkreadfile, chkwritefile)
            nRows.Resizable = DataGridViewTriState.False
            ' The string flags are compared with False through VB's loose conversion. A row that
            ' fails either check is painted maroon on white.
            If chkwritefile = False Or chkreadfile = False Then
                nRows.DefaultCellStyle.BackColor = Color.Maroon
                nRows.DefaultCellStyle.ForeColor = Color.White
            End If
            DataGridView2.Rows.Add(nRows)
        Next

    End Sub

    Function chkfilewrite(ByVal myfile As String) As Boolean
        Try
            Dim fi As New IO.FileInfo(myfile)
            ' The read-only attribute is checked first, so such a file is reported unwritable
            ' without any ACL test.
            If fi.IsReadOnly Then
                Return False
            End If

            Dim Check = New CheckPerm
            With Check
                .UserName = System.Environment.UserDomainName & "\" & Environment.UserName
                .AccessMask = FileAccessType.FILE_GENERIC_WRITE
                .Path = myfile
            End With
            If Check.HasAccess Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Reads the folder's ACL, inherited rules included, with NTAccount names. It returns True as
    ''' soon as any Allow rule is found, whatever account or rights that rule covers. An unreadable
    ''' ACL or any other exception returns False.
    ''' </summary>
    Function chkfolderwrite(ByVal myfolder As String) As Boolean

        Dim bIsWriteable As Boolean = False
        Try
            Dim oDirInfo As System.Security.AccessControl.DirectorySecurity = System.IO.Directory.GetAccessControl(myfolder)
            Dim AuthorizationRules As AuthorizationRuleCollection = oDirInfo.GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount))

            Dim Rule As FileSystemAccessRule
            For Each Rule In AuthorizationRules
                If Rule.AccessControlType = AccessControlType.Allow Then
                    bIsWriteable = True
                    Exit For
                End If
            Next Rule
        Catch ex As System.UnauthorizedAccessException
            bIsWriteable = False
            Return bIsWriteable
        Catch ex As System.Exception
            bIsWriteable = False
            Return bIsWriteable
        End Try
        Return bIsWriteable
    End Function
    'Open Folders on grid click
    Private Sub DataGridView2_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView2.CellDoubleClick

        Try
            ' Opens the path in column 0 of the first selected row through the shell, so a file
            ' opens in its associated program. Errors such as a missing file are shown in full.
            Dim myfolder As String = CStr(DataGridView2.SelectedRows.Item(0).Cells(0).Value)
            Process.Start(myfolder)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

#Region "Folder Properites"
    ''' <summary>
    ''' Mirrors the Win32 SHELLEXECUTEINFO layout for ShellExecuteEx. Field order and types must
    ''' stay as declared, because ShowProperties passes Marshal.SizeOf of this structure as cbSize.
    ''' </summary>
    Structure SHELLEXECUTEINFO
        Public cbSize As Int32
        Public fMask As Int32
        Public hwnd As IntPtr
        <MarshalAs(UnmanagedType.LPTStr)> Public lpVerb As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpFile As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpParameters As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpDirectory As String
        Public nShow As Int32
        Public hInstApp As IntPtr
        Public lpIDList As IntPtr
        <MarshalAs(UnmanagedType.LPTStr)> Public lpClass As String
        Public hkeyClass As IntPtr
        Public dwHotKey As Int32
        Public hIcon As IntPtr
        Public hProcess As IntPtr
    End Structure

    ''' <summary>
    ''' Auto picks the ANSI or Unicode entry point to match the LPTStr marshalling of the string
    ''' fields.
    ''' </summary>
    Private Declare Auto Function ShellExecuteEx Lib "Shell32" (ByRef lpExecInfo As SHELLEXECUTEINFO) As Boolean

    Const SEE_MASK As UInt32 = &HC
    Const SEE_MASK_INVOKEIDLIST As Int32 = &HC
    Const SEE_MASK_NOCLOSEPROCESS As Int32 = &H40
    Const SEE_MASK_FLAG_NO_UI As Int32 = &H400
    ''' <summary>
    ''' Opens the shell Properties dialog for FileName with the given owner window. The result of
    ''' ShellExecuteEx is ignored, so True is returned even when the dialog couldn't be shown.
    ''' </summary>
    Function ShowProperties(ByVal FileName As String, ByVal OwnerhWnd As System.Int64) As Boolean
        Dim SHInfo As New SHELLEXECUTEINFO
        SHInfo = New SHELLEXECUTEINFO
        ' cbSize must hold the marshalled size, or the API rejects the structure.
        SHInfo.cbSize = Marshal.SizeOf(SHInfo)
        ' &HC Or &H40 Or &H400 gives &H44C.
        SHInfo.fMask = SEE_MASK_INVOKEIDLIST Or SEE_MASK_NOCLOSEPROCESS Or SEE_MASK_FLAG_NO_UI
        'SEE_MASK_INVOKEIDLIST. Indicates that the lpIDList member must be used.
        'The lpIDList member is not currently used and must be set to NULL. This value overrides SEE_MASK_NOCLOSEPROCESS.

        '(Optional) Default = SEE_MASK_FLAG_NO_UI 
        'SEE_MASK_FLAG_NO_UI. Do not display an error message box if an error occurs.
        SHInfo.lpVerb = "properties"
        SHInfo.lpFile = FileName
        SHInfo.hwnd = OwnerhWnd
        ShellExecuteEx(SHInfo)
        Return True


    End Function
#End Region

#Region "Data Permission Checker"

    ''' <summary>
    ''' Replaced by BackgroundWorker1_DoWork on each scan and bound to DataGridView3 in
    ''' RunWorkerCompleted.
    ''' </summary>
    Dim allfiles As DataTable
    ''' <summary>
    ''' The scan asks for confirmation every time the tab is selected, unless the previous scan is
    ''' still running; that scan then goes on and shows its results.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' The IsBusy test stops a second RunWorkerAsync from starting while a scan runs, since
        ' that call throws on a busy worker.
        If TabControl1.SelectedTab Is TabPage4 AndAlso Not BackgroundWorker1.IsBusy Then
            Dim mfm As Integer = MsgBox("Are you sure you want to run the data permission checker?", vbYesNo + vbQuestion)
            If mfm = vbYes Then
                ToolStripProgressBar1.Visible = True
                ToolStripStatusLabel1.Visible = True
                BackgroundWorker1.RunWorkerAsync()
            End If
        End If
        ' The file checker asks no confirmation and rebuilds its grid on every visit to TabPage3.
        If TabControl1.SelectedTab Is TabPage3 Then
            SWFileChkrGrid()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and scans three places: the files one level inside each subfolder
    ''' of path_cadcat, and the files directly in path_mfgsup and path_syms. Each row holds the path
    ''' and chkfilewrite's result as text.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        allfiles = New DataTable
        allfiles.Columns.Add("Location")
        allfiles.Columns.Add("Writable")
        ' All three listings are taken before any scanning, so if any of the three roots can't be
        ' read, the scan ends before a single row is added.
        Dim dirs = IO.Directory.GetDirectories(path_cadcat)
        Dim dirs2 = IO.Directory.GetFiles(path_mfgsup)

        Dim dirs3 = IO.Directory.GetFiles(path_syms)

        For Each catdir As String In dirs
            ' Only the files directly inside each catalog folder are checked; deeper subfolders
            ' are skipped.
            Dim files = IO.Directory.GetFiles(catdir)
            For Each catfile As String In files
                allfiles.Rows.Add(catfile, CStr(chkfilewrite(catfile)))
            Next
            ' The folder count is passed as the progress value, and ProgressChanged uses it as the
            ' bar maximum while stepping once per report. With 40 catalog folders, each report
            ' sets Maximum to 40 and the bar is full after the 40th.
            BackgroundWorker1.ReportProgress((dirs.Length), "Scanning Catalogs...")
        Next

        ' The bar is reset between phases on the UI thread, after the progress reported so far.
        Me.Invoke(Sub() ToolStripProgressBar1.Value = 0)

        For Each mfgfile As String In dirs2
            allfiles.Rows.Add(mfgfile, CStr(chkfilewrite(mfgfile)))
            ' This phase reports once per file, so the number of files in path_mfgsup sets the
            ' maximum.
            BackgroundWorker1.ReportProgress((dirs2.Length), "Scanning MFGSupport...")
        Next
        Me.Invoke(Sub() ToolStripProgressBar1.Value = 0)

        For Each symfile As String In dirs3
            allfiles.Rows.Add(symfile, CStr(chkfilewrite(symfile)))
            BackgroundWorker1.ReportProgress((dirs3.Length), "Scanning Symbols...")
        Next
        Me.Invoke(Sub() ToolStripProgressBar1.Value = 0)


    End Sub

    ''' <summary>
    ''' Runs on the UI thread for each report: the text goes to the status label, and the bar
    ''' advances one step toward the maximum carried in ProgressPercentage.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ToolStripStatusLabel1.Text = e.UserState
        ToolStripProgressBar1.Step = 1
        ' ProgressPercentage carries a count here, not a percentage, so values above 100 are
        ' expected.
        ToolStripProgressBar1.Maximum = e.ProgressPercentage
        ToolStripProgressBar1.PerformStep()

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Hides the bar and label that were shown when the scan started.
        ToolStripProgressBar1.Visible = False
        ToolStripStatusLabel1.Visible = False
        ' A folder that can't be read ends the scan; what was scanned before it is still shown.
        If Not e.Error Is Nothing Then MsgBox(e.Error.ToString)
        DataGridView3.Rows.Clear()
        ' The grid's columns come from allfiles, Location then Writable, and the two AutoSizeMode
        ' lines address them by that index.
        DataGridView3.DataSource = allfiles

        DataGridView3.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridView3.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells


    End Sub

    Private Sub DataGridView3_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView3.CellPainting
        ' The Writable cells hold the strings "True" and "False", so a "False" cell colours its
        ' whole row. The row style stays set for later paints.
        If e.Value = "False" Then
            DataGridView3.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Maroon
            DataGridView3.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Color.White
        End If
    End Sub
#End Region

#End Region

#Region "Legacy Installed Pointers"


    ''' <summary>
    ''' Each default button writes its standard folder into the box and then saves at once, so
    ''' inisave sees the new value.
    ''' </summary>
    Private Sub btnCatDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatDefault.Click
        Me.txtCats.Text = path_progdata & "\LanleVel\Data\Catalogs"
        inisave()
    End Sub

    Private Sub btnSymDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSymDefault.Click
        Me.txtSyms.Text = path_progdata & "\LanleVel\Data\Symbols"
        inisave()
    End Sub

    Private Sub btnMFGDefault_Click(sender As System.Object, e As System.EventArgs) Handles btnMFGDefault.Click
        Me.txtMFGSupport.Text = path_progdata & "\LanleVel\Data\MfgSupportFiles"
        inisave()
    End Sub

    Private Sub btnSymCatDefault_Click(sender As System.Object, e As System.EventArgs) Handles btnSymCatDefault.Click
        Me.txtSymCats.Text = path_progdata & "\LanleVel\Data\Catalogs"
        inisave()
    End Sub

    ''' <summary>
    ''' Only an OK result changes the box and saves. Cancel leaves both the box and the INI files as
    ''' they were.
    ''' </summary>
    Private Sub btnCatBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatBrowse.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtCats.Text = FolderBrowserDialog1.SelectedPath
            inisave()
        End If
    End Sub

    Private Sub btnSymBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSymBrowse.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtSyms.Text = FolderBrowserDialog1.SelectedPath
            inisave()
        End If
    End Sub

    Private Sub btnSymCatBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnSymCatBrowse.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtSymCats.Text = FolderBrowserDialog1.SelectedPath
            inisave()
        End If
    End Sub

    Private Sub btnMFGBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnMFGBrowse.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtMFGSupport.Text = FolderBrowserDialog1.SelectedPath
            inisave()
        End If
    End Sub

    ''' <summary>
    ''' Opens the shown path.
    ''' </summary>
    Private Sub txtCats_MouseDoubleClick(sender As System.Object, e As System.EventArgs) Handles txtCats.MouseDoubleClick
        OpenFile(txtCats.Text)
    End Sub

    Private Sub txtSymCats_MouseDoubleClick(sender As System.Object, e As System.EventArgs) Handles txtSymCats.MouseDoubleClick
        OpenFile(txtSymCats.Text)
    End Sub

    Private Sub txtSyms_MouseDoubleClick(sender As System.Object, e As System.EventArgs) Handles txtSyms.MouseDoubleClick
        OpenFile(txtSyms.Text)
    End Sub

    Private Sub txtMFGSupport_MouseDoubleClick(sender As System.Object, e As System.EventArgs) Handles txtMFGSupport.MouseDoubleClick
        OpenFile(txtMFGSupport.Text)
    End Sub

    Private Sub txtR22_MouseDoubleClick(sender As System.Object, e As System.EventArgs) Handles txtR22.MouseDoubleClick
        OpenFile(txtR22.Text)
    End Sub

    Private Sub txtR21_MouseDoubleClick(sender As System.Object, e As System.EventArgs) Handles txtR21.MouseDoubleClick
        OpenFile(txtR21.Text)
    End Sub

    Private Sub txtR20_MouseDoubleClick(sender As System.Object, e As System.EventArgs) Handles txtR20.MouseDoubleClick
        OpenFile(txtR20.Text)
    End Sub

    Private Sub txtR19_MouseDoubleClick(sender As System.Object, e As System.EventArgs) Handles txtR19.MouseDoubleClick
        OpenFile(txtR19.Text)
    End Sub

    Private Sub txtR18_MouseDoubleClick(sender As System.Object, e As System.EventArgs) Handles txtR18.MouseDoubleClick
        OpenFile(txtR18.Text)
    End Sub

    ''' <summary>
    ''' Writes every pointer box into the pointer INI files in both the Windows folder and
    ''' ProgramData. An empty release box first removes that section from both files, and its value
    ''' is then passed as Nothing, which removes the key as well.
    ''' </summary>
    Sub inisave()
        Try

            Dim R22 As String = ""
            Dim R21 As String = ""
            Dim R20 As String = ""
            Dim R18 As String = ""
            Dim R19 As String = ""
            ' WritePrivateProfileString with a Nothing key deletes the whole section, so clearing
            ' a box erases the section rather than leaving an empty Path entry.
            If txtR22.Text = "" Then
                WritePrivateProfileString("ProgramFiles2018", Nothing, Nothing, path_windir & "\PSSymbolsPointer.ini")
                WritePrivateProfileString("ProgramFiles2018", Nothing, Nothing, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
                R22 = Nothing
            Else
                R22 = txtR22.Text
            End If

            If txtR21.Text = "" Then
                WritePrivateProfileString("ProgramFiles2017", Nothing, Nothing, path_windir & "\PSSymbolsPointer.ini")
                WritePrivateProfileString("ProgramFiles2017", Nothing, Nothing, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
                R21 = Nothing
            Else
                R21 = txtR21.Text
            End If


            If txtR20.Text = "" Then
                WritePrivateProfileString("ProgramFiles2015", Nothing, Nothing, path_windir & "\PSSymbolsPointer.ini")
                WritePrivateProfileString("ProgramFiles2015", Nothing, Nothing, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
                R20 = Nothing
            Else
                R20 = txtR20.Text
            End If

            If txtR19.Text = "" Then
                WritePrivateProfileString("ProgramFiles2013", Nothing, Nothing, path_windir & "\PSSymbolsPointer.ini")
                WritePrivateProfileString("ProgramFiles2013", Nothing, Nothing, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
                R19 = Nothing
            Else
                R19 = txtR19.Text
            End If

            If txtR18.Text = "" Then
                WritePrivateProfileString("ProgramFiles2010", Nothing, Nothing, path_windir & "\PSSymbolsPointer.ini")
                WritePrivateProfileString("ProgramFiles2010", Nothing, Nothing, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
                R18 = Nothing
            Else
                R18 = txtR18.Text
            End If


            'write new root ini for new versions
            WritePrivateProfileString("PSCatalogsInstalledINI", "Path", txtCats.Text, path_windir & "\PSInstalledPointer.ini")
            WritePrivateProfileString("PSCatalogsInstalledINI", "Path", txtSymCats.Text, path_windir & "\PSSymbolsPointer.ini")
            WritePrivateProfileString("MfgSupportFiles", "Path", txtMFGSupport.Text, path_windir & "\PSSymbolsPointer.ini")
            WritePrivateProfileString("LanbenexSymbols", "Path", txtSyms.Text, path_windir & "\PSSymbolsPointer.ini")

            ' The Windows-folder copy receives the four data paths plus only the txtR18 and txtR19
            ' values. The other three release values go to the ProgramData copy alone.
            WritePrivateProfileString("ProgramFiles2010", "Path", R18, path_windir & "\PSSymbolsPointer.ini")
            WritePrivateProfileString("ProgramFiles2013", "Path", R19, path_windir & "\PSSymbolsPointer.ini")

            'write new root ini for new versions
            WritePrivateProfileString("PSCatalogsInstalledINI", "Path", txtCats.Text, path_progdata & "\LanleVel\PSInstalledPointer.ini")
            ' The same four data values go to the ProgramData copies, which inipaths prefers
            ' whenever they exist.
            WritePrivateProfileString("PSCatalogsInstalledINI", "Path", txtSymCats.Text, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
            WritePrivateProfileString("MfgSupportFiles", "Path", txtMFGSupport.Text, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
            WritePrivateProfileString("LanbenexSymbols", "Path", txtSyms.Text, path_progdata & "\LanleVel\PSSymbolsPointer.ini")

            'write new paths and delete new root inis for new versions
            WritePrivateProfileString("ProgramFiles2018", "Path", R22, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
            WritePrivateProfileString("ProgramFiles2017", "Path", R21, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
            WritePrivateProfileString("ProgramFiles2015", "Path", R20, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
            WritePrivateProfileString("ProgramFiles2010", "Path", R18, path_progdata & "\LanleVel\PSSymbolsPointer.ini")
            WritePrivateProfileString("ProgramFiles2013", "Path", R19, path_progdata & "\LanleVel\PSSymbolsPointer.ini")

        Catch ex As Exception
            ' Any exception stops the remaining writes and is shown in full.
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current boxes as they stand.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        inisave()
    End Sub

    Private Sub btnR22Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR22Default.Click
        ' Default release folders follow one pattern, path_progfiles86 plus a per-release
        ' subfolder, here R22.
        Me.txtR22.Text = path_progfiles86 & "\LanleVel\ProjectSymbols\R22"
        inisave()
    End Sub

    Private Sub btnR21Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR21Default.Click
        Me.txtR21.Text = path_progfiles86 & "\LanleVel\ProjectSymbols\R21"
        inisave()
    End Sub

    Private Sub btnR20Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR20Default.Click
        Me.txtR20.Text = path_progfiles86 & "\LanleVel\ProjectSymbols\R20"
        inisave()
    End Sub

    Private Sub btnR19Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR19Default.Click
        Me.txtR19.Text = path_progfiles86 & "\LanleVel\ProjectSymbols\R19"
        inisave()
    End Sub

    Private Sub btnR18Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR18Default.Click
        Me.txtR18.Text = path_progfiles86 & "\LanleVel\ProjectSymbols\R18"
        inisave()
    End Sub


    Private Sub btnR22Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR22Browse.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtR22.Text = FolderBrowserDialog1.SelectedPath
            inisave()
        End If
    End Sub

    Private Sub btnR21Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR21Browse.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtR21.Text = FolderBrowserDialog1.SelectedPath
            inisave()
        End If
    End Sub

    Private Sub btnR20Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR20Browse.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtR20.Text = FolderBrowserDialog1.SelectedPath
            inisave()
        End If
    End Sub

    Private Sub btnR18Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR18Browse.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtR18.Text = FolderBrowserDialog1.SelectedPath
            inisave()
        End If
    End Sub

    Private Sub btnR19Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR19Browse.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtR19.Text = FolderBrowserDialog1.SelectedPath
            inisave()
        End If
    End Sub

    ''' <summary>
    ''' Opens the folder at path_virtstore; refreshbtn enables this button only when that folder
    ''' exists.
    ''' </summary>
    Private Sub btnVirtStore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVirtStore.Click
        OpenFile(path_virtstore)
    End Sub

    ''' <summary>
    ''' Beta mode removes the local marker, and beta.test is created only when Delfile returns True.
    ''' </summary>
    Private Sub rdoBeta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoBeta.Click
        If Delfile(path_notify & "\betalocal.test") = True Then
            CreateFile(path_notify & "\beta.test")
        End If
    End Sub

    ''' <summary>
    ''' Local beta mode removes beta.test, and betalocal.test is created only when Delfile returns
    ''' True.
    ''' </summary>
    Private Sub rdoBetaLocal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoBetaLocal.Click
        If Delfile(path_notify & "\beta.test") = True Then
            CreateFile(path_notify & "\betalocal.test")
        End If
    End Sub

    ''' <summary>
    ''' Normal mode means neither marker file exists, so both are removed whatever each call
    ''' returns.
    ''' </summary>
    Private Sub rdoNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoNormal.Click
        Delfile(path_notify & "\betalocal.test")
        Delfile(path_notify & "\beta.test")
    End Sub

    ''' <summary>
    ''' Builds the catalog list INI from the folders under path_cat; Button2 builds the symbol list
    ''' from the same folders.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        BuildINI(path_cat & "\PSCatalogsInstalled.ini", False)
    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        BuildINI(path_cat & "\PSSymbolsInstalled.ini", True)
    End Sub

    ''' <summary>
    ''' Regenerates inipath from scratch. Every folder under path_cat that holds CATSETUP.INI adds
    ''' its manufacturer to the Installed Manufacturers list and gets a manufacturer section, plus
    ''' one section per update catalog, each pointing back at the folder. Symbol mode skips
    ''' 7-character folders and renames known manufacturers to short names.
    ''' </summary>
    Sub BuildINI(ByVal inipath As String, ByVal issym As Boolean)

        Try
            ' The file is deleted and NUMENTRIES reset to 0 first. The count is then read back
            ' from this same file for each folder, so each manufacturer gets the next number.
            Delfile(inipath)
            WritePrivateProfileString("Installed Manufacturers", "NUMENTRIES", "0", inipath)
            Dim dirs = IO.Directory.GetDirectories(path_cat)
            For Each catdir As String In dirs
                Dim chkfolder As String = IO.Path.GetFileName(catdir)
                Dim myfile As String = catdir & "\CATSETUP.INI"
                Dim myEndNum As String = ""

                If IO.File.Exists(myfile) = True Then
                    ' A 7-character folder name is read as three leading characters and four
                    ' digits. For "ABC1234", Substring(3) gives "1234" and the suffix becomes "
                    ' 2012_34", which is appended to every section and entry name for that folder.
                    If chkfolder.Count = 7 Then
                        If issym = True Then
                            Continue For
                        Else
                            myEndNum = chkfolder.Substring(3, chkfolder.Count - 3)
                            myEndNum = " 20" & myEndNum.Substring(0, 2) & "_" & myEndNum.Substring(2, 2)
                        End If

                    End If
                    ' Only the first manufacturer listed in CATSETUP.INI is used. intmfgname keeps
                    ' that original name because the CATSETUP.INI sections are keyed by it even
                    ' after mfgname is shortened.
                    Dim mfgname As String = ReadINI(myfile, "Manufacturers", "1", "")
                    Dim intmfgname As String = mfgname
                    Dim mfgfolder As String = chkfolder
                    Dim mfgdate As String = ReadINI(myfile, mfgname & " SETUP INFO", "Date", "")
                    ' With NUMENTRIES at 0, the first folder writes a count of 1 and key "1"; the
                    ' second reads 1 and writes 2, and so on.
                    Dim OldQty As Integer = CInt(ReadINI(inipath, "Installed Manufacturers", "NUMENTRIES", "0"))
                    Dim updcatnum As Integer

                    If issym = True Then
                        ' mfgarray and mfgarray2 are parallel: a name matching position j of the
                        ' first is replaced by position j of the second, so both must keep the
                        ' same length and order. Names that aren't listed pass through unchanged.
                        Dim mfgarray() As String = {"ALLSTEEL INC.", "AMERICAN SEATING USA", "GROUPE LACASSE", "INWOOD OFFICE ENVIRONMENTS",
                                                    "KIMBALL OFFICE", "NATIONAL OFFICE FURNITURE", "STEELCASE USA", "TEKNION UNIVERSAL", "HAWORTH USA"}
                        Dim mfgarray2() As String = {"ALLSTEEL", "AMERICAN SEATING", "GROUPE LACASSE US", "INWOOD",
                                                    "KIMBALL", "NATIONAL", "STEELCASE", "TEKNION", "HAWORTH"}
                        For j As Integer = 0 To mfgarray.Count - 1
                            If mfgname = mfgarray(j) Then
                                mfgname = mfgarray2(j)
                            End If
                        Next
                    End If


                    ' VB converts the Integer arguments to strings for the INI call.
                    WritePrivateProfileString("Installed Manufacturers", "NUMENTRIES", OldQty + 1, inipath)
                    WritePrivateProfileString("Installed Manufacturers", OldQty + 1, (mfgname & myEndNum), inipath)

                    ' The update-catalog count comes from the manufacturer's section in
                    ' CATSETUP.INI and is 0 when that section is absent.
                    updcatnum = CInt(ReadINI(myfile, intmfgname & " UPDATE CATALOGS", "NUMENTRIES", "0"))


                    WritePrivateProfileString(mfgname & myEndNum, "MFG", mfgfolder, inipath)
                    WritePrivateProfileString(mfgname & myEndNum, "PASSWORD", "0", inipath)
                    WritePrivateProfileString(mfgname & myEndNum, "Date", mfgdate, inipath)
                    WritePrivateProfileString(mfgname & myEndNum, "NUMENTRIES", updcatnum, inipath)


                    ' For each update catalog n, the manufacturer section gets key n naming the
                    ' catalog's section, and that section gets back-references to the manufacturer
                    ' and the folder path. A count of 0 writes no catalog sections.
                    For catQty = 1 To updcatnum
                        Dim updateEntry As String = ReadINI(myfile, intmfgname & " UPDATE CATALOGS", catQty, "0")

                        WritePrivateProfileString(mfgname & myEndNum, catQty, (updateEntry & myEndNum), inipath)
                        WritePrivateProfileString(updateEntry & myEndNum, "MFG", (mfgname & myEndNum), inipath)
                        WritePrivateProfileString(updateEntry & myEndNum, "PATH", catdir, inipath)
                        WritePrivateProfileString(updateEntry & myEndNum, "CATALOG", "15844", inipath)

                    Next

                End If

            Next

            ' The closing message depends only on the mode. An exception anywhere ends the build
            ' with a partly written file and shows the error.
            If issym = True Then
                MsgBox("Finished Building Symbols INI")
            Else
                MsgBox("Finished Building Catalogs INI")
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


#End Region


#End Region

End Class
