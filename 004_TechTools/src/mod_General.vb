''' <summary>
''' The folders and files every tool works on, and the file helpers the forms share. The paths
''' follow the machine through Environment.GetFolderPath. The Windows-folder copies (…1) are the
''' old INI locations; the ProgramData copies (…2) are the new ones.
''' </summary>
Module mod_General

    Public path_progdata As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    Public path_windir As String = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
    Public path_progfiles86 As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
    Public path_rsa As String = path_progdata & "\Microsoft\Crypto\RSA"
    Public path_virtstore As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\VirtualStore"
    Public path_notify As String = path_progdata & "\LanleVel\ProjectNotify"
    Public path_cat As String = path_progdata & "\LanleVel\Data\Catalogs"
    Public path_cadcat As String = path_cat
    Public path_mfgsup As String = path_progdata & "\LanleVel\Data\MfgSupportFiles"
    Public path_syms As String = path_progdata & "\LanleVel\Data\Symbols"

    ' Licence files, named by the product ID the licence grid shows.
    Public path_spec_code As String = path_progdata & "\LanleVel\301.cfg"
    Public path_sym_code As String = path_progdata & "\LanleVel\250.cfg"
    Public path_ws_code As String = path_progdata & "\LanleVel\402.cfg"
    Public path_hw_code As String = path_progdata & "\LanleVel\401.cfg"
    Public path_u2_code As String = path_progdata & "\LanleVel\404.cfg"
    Public path_hc_code As String = path_progdata & "\LanleVel\406.cfg"
    Public path_tek_code As String = path_progdata & "\LanleVel\425.cfg"
    Public path_ais_code As String = path_progdata & "\LanleVel\413.cfg"
    Public path_aa_code As String = path_progdata & "\LanleVel\407.cfg"
    Public path_hn26_code As String = path_progdata & "\LanleVel\412.cfg"
    Public path_hn_code As String = path_progdata & "\LanleVel\411.cfg"
    Public path_team_code As String = path_progdata & "\LanleVel\311.cfg"
    Public path_tc_code As String = path_progdata & "\LanleVel\405.cfg"
    Public path_hon_code As String = path_progdata & "\LanleVel\415.cfg"

    ' Files the Software File Checker lists.
    Public path_catpointer1 As String = path_windir & "\PSInstalledPointer.ini"
    Public path_catpointer2 As String = path_progdata & "\LanleVel\PSInstalledPointer.ini"
    Public path_sympointer1 As String = path_windir & "\PSSymbolsPointer.ini"
    Public path_sympointer2 As String = path_progdata & "\LanleVel\PSSymbolsPointer.ini"
    Public path_pswin4 As String = path_progdata & "\LanleVel\PSwin4.ini"
    Public path_psplacea As String = path_windir & "\PSPlaceA.ini"
    Public path_psplacea2 As String = path_progdata & "\LanleVel\PSPlaceA.ini"
    Public path_recent As String = path_windir & "\PSRecent.ini"
    Public path_recent2 As String = path_progdata & "\LanleVel\PSRecent.ini"
    Public path_catact As String = path_windir & "\PSCatalogsActive.ini"
    Public path_symact As String = path_windir & "\PSSymbolsActive.ini"
    Public path_catact2 As String = path_progdata & "\LanleVel\PSCatalogsActive.ini"
    Public path_symact2 As String = path_progdata & "\LanleVel\PSSymbolsActive.ini"
    Public path_print As String = path_progdata & "\LanleVel\PSPrint.ini"
    Public path_pmver As String = path_progdata & "\LanleVel\PMVersion.ini"

    ''' <summary>
    ''' The value of key in section, or def when the file, the section or the key is missing.
    ''' </summary>
    Public Function ReadINI(ByVal file As String, ByVal section As String, ByVal key As String, ByVal def As String) As String
        Dim sb As New System.Text.StringBuilder(2048)
        GetPrivateProfileString(section, key, def, sb, sb.Capacity, file)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Deletes the file. True when it is gone afterwards, also when it was never there.
    ''' </summary>
    Public Function Delfile(ByVal path As String) As Boolean
        Try
            If IO.File.Exists(path) Then IO.File.Delete(path)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Not IO.File.Exists(path)
    End Function

    Public Sub Delfolder(ByVal path As String)
        Try
            If IO.Directory.Exists(path) Then IO.Directory.Delete(path, True)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty marker file, and its folder when missing.
    ''' </summary>
    Public Sub CreateFile(ByVal path As String)
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
            IO.File.Create(path).Close()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a folder or file with the shell.
    ''' </summary>
    Public Sub OpenFile(ByVal path As String)
        Try
            Process.Start(path)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

End Module
