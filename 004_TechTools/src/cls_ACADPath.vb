' Adds folder entries to AutoCAD user profiles in the registry and registers a PSPlace ARX loader
' for each AutoCAD release it finds. The shared acadlist holds release key paths; each public
' function first calls getreglist to refill it and then walks every entry. An entry is handled
' only if its registry keys open. AddPanelPath appends existing toolpak folders to each profile's
' ACAD search path. AddSearchPath appends the folders read from an INI file, adds trusted paths
' and writes the loader key, and Detect only sets the shared release flags. Each function returns
' 0 on success, or 1 after showing the exception in a message box.
Imports System
Imports Microsoft.Win32
Imports System.IO

Public Class cls_ACADPath
    ''' <summary>
    ''' Registry key paths, relative to a hive root, of the AutoCAD releases to look for; getreglist
    ''' clears and refills it, so callers must call getreglist before they read it.
    ''' </summary>
    Public Shared Property acadlist As New ArrayList
    ''' <summary>
    ''' Release flags that Detect resets and then sets to True when a matching release has at least
    ''' one profile with a General key.
    ''' </summary>
    Public Shared Property R22 As Boolean
    Public Shared Property R21 As Boolean
    Public Shared Property R201 As Boolean
    Public Shared Property R20 As Boolean
    Public Shared Property R18 As Boolean
    Public Shared Property R19 As Boolean
    ''' <summary>
    ''' Read once from the machine-level environment when the class is first used; "x86" selects the
    ''' 32-bit registry view and the plain Program Files path, and any other value selects the
    ''' 64-bit view.
    ''' </summary>
    Public Shared Property Processor As String = System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE", EnvironmentVariableTarget.Machine)

    ''' <summary>
    ''' Appends each toolpak folder that exists for a release to the ACAD value of every profile of
    ''' that release under HKEY_CURRENT_USER, skipping folders the value already contains.
    ''' </summary>
    Public Shared Function AddPanelPath() As Integer
        Dim inidirectory As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\ProjectMatrix\PSSymbolsPointer.ini"
        Try
            getreglist()

            ' The default folder assumes a 64-bit machine, where the toolpaks sit under Program
            ' Files (x86); it is swapped together with the registry view.
            Dim acaddirectory As String = "C:\Program Files (x86)\ProjectMatrix"
            Dim regview As RegistryView = RegistryView.Registry64
            If Processor = "x86" Then
                acaddirectory = "C:\Program Files\ProjectMatrix"
                regview = RegistryView.Registry32
            End If

            ''check array for valid registry settings
            Dim foundlist As New ArrayList
            ' Toolpak folder names looked for under acaddirectory; a name is used only if its
            ' per-release subfolder exists.
            Dim namelist As String() = {"AIS Toolpak", "Allsteel Toolpak", "First Office Staks", "Haworth Toolpak", "Herman Miller Toolpak", "HON Abound Toolpak", "ICF Toolpak", "Teknion Toolpak", "Trendway Toolpak", "Teknion GEO Toolpak"}
            For Each entry As String In acadlist
                Dim subentries As String() = entry.Split("\")
                ' The key path holds literal double backslashes, so Split on "\" yields empty
                ' items between names and index 6 is the release segment; for
                ' "...\\R22.0\\ACAD-1001:409" item 6 is "R22.0" and dropping the last two
                ' characters gives "R22".
                Dim acadver As String = subentries(6).Substring(0, subentries(6).Count - 2)
                Dim regkey As String = entry & "\\Profiles"
                ' A missing Profiles key means the user has no profile for this release, so the
                ' release is skipped.
                Dim regKey1 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, regview).OpenSubKey(regkey)
                If Not regKey1 Is Nothing Then
                    Dim rkeys As String() = regKey1.GetSubKeyNames
                    For Each regk As String In rkeys
                        ' The General key is opened writable because the ACAD value is rewritten
                        ' below.
                        Dim regKey2 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, regview).OpenSubKey(regkey & "\\" & regk & "\\" & "General", True)
                        Dim acadst As String = regKey2.GetValue("ACAD")
                        For Each n As String In namelist
                            ' For example, on a 64-bit machine with the "ICF Toolpak" name and
                            ' release "R22", this gives C:\Program Files (x86)\ProjectMatrix\ICF
                            ' Toolpak\R22.
                            Dim checkdir As String = String.Format("{0}\{1}\{2}", acaddirectory, n, acadver)
                            If Directory.Exists(checkdir) Then
                                ' The comparison ignores case, so the same folder written with
                                ' different casing is not added again when the function runs more
                                ' than once.
                                If acadst.ToUpper.Contains(checkdir.ToUpper) = False Then
                                    ' The value is re-read so a folder appended earlier in this
                                    ' loop for another toolpak is kept in the new string.
                                    acadst = regKey2.GetValue("ACAD")
                                    Dim newst As String = acadst & checkdir & ";"
                                    ' The new folder always ends with ";"; a missing separator is
                                    ' inserted first, so "A;B" becomes "A;B;<folder>;".
                                    If acadst.EndsWith(";") = False Then
                                        newst = acadst & ";" & checkdir & ";"
                                    End If
                                    regKey2.SetValue("ACAD", newst)
                                    regKey2.Flush()
                                End If
                            End If
                        Next
                        regKey2.Close()
                    Next
                    regKey1.Close()
                End If
            Next

        Catch ex As Exception
            ' Any failure stops the whole run; registry changes already flushed for earlier
            ' profiles remain.
            MsgBox(ex.ToString)
            Return 1
        End Try


        Return 0
    End Function

    ''' <summary>
    ''' Adds the release's program folder from the INI file to each profile's ACAD value, extends
    ''' TRUSTEDPATHS for some releases, and creates an Applications\PSPlace key that points at the
    ''' matching ARX file.
    ''' </summary>
    Public Shared Function AddSearchPath() As Integer
        Dim inidirectory As String = path_progdata & "\LanleVel\PSSymbolsPointer.ini"

        ' Each release family reads its folder from one INI section; R18.x uses the 2010 section,
        ' R19.x the 2013 section and both R20.x releases the 2015 section.
        Dim d22 As String = ReadINI(inidirectory, "ProgramFiles2018", "PATH", "")
        Dim d21 As String = ReadINI(inidirectory, "ProgramFiles2017", "PATH", "")
        Dim d2016 As String = ReadINI(inidirectory, "ProgramFiles2016", "PATH", "")
        Dim d2015 As String = ReadINI(inidirectory, "ProgramFiles2015", "PATH", "")
        Dim d2010 As String = ReadINI(inidirectory, "ProgramFiles2010", "PATH", "")
        Dim d13 As String = ReadINI(inidirectory, "ProgramFiles2013", "PATH", "")
        Dim arx As String = ReadINI(inidirectory, "ProgramFiles2013", "PATH", "")

        Dim path1 As String = ReadINI(inidirectory, "ProgramFiles2015", "PATH", "")
        Dim path2 As String = ReadINI(inidirectory, "ProgramFiles2017", "PATH", "")
        Dim path3 As String = ReadINI(inidirectory, "ProgramFiles2018", "PATH", "")

        Dim newpath1 As String = ""
        Dim trustedpath1 As String = ""
        Dim trustedpath2 As String = ""
        Dim trustedpath3 As String = ""
        Dim trustedpath4 As String = ""

        ' The trusted entry is the directory two levels above the INI path, prefixed with ";" so
        ' it can be appended directly; for "D:\Tools\2015\Bin" this gives ";D:\Tools\...".
        If arx <> "" Then
            newpath1 = ";" & System.IO.Path.GetDirectoryName(Path.GetDirectoryName(arx)) & "\..."
        End If

        ' An empty INI value leaves its trusted entry empty, and empty entries are skipped when
        ' TRUSTEDPATHS is updated.
        If path1 <> "" Then
            trustedpath1 = ";" & System.IO.Path.GetDirectoryName(Path.GetDirectoryName(path1)) & "\..."
            trustedpath2 = ";" & System.IO.Path.GetDirectoryName(Path.GetDirectoryName(path1)) & "\..."
        End If
        If path2 <> "" Then
            trustedpath3 = ";" & System.IO.Path.GetDirectoryName(Path.GetDirectoryName(path2)) & "\..."
        End If
        If path3 <> "" Then
            trustedpath4 = ";" & System.IO.Path.GetDirectoryName(Path.GetDirectoryName(path3)) & "\..."
        End If

        Try
            getreglist()


            For Each entry As String In acadlist
                Dim regver As String = entry
                Dim regkey As String = entry & "\\Profiles"
                Dim appkey As String = regver & "\\Applications\\PSPlace"
                Dim regKey1 As RegistryKey = Nothing
                Dim regKey2 As RegistryKey = Nothing
                Dim regkey3 As RegistryKey = Nothing
                Dim regkey4 As RegistryKey = Nothing
                Dim suffix As String = ""
                Dim psplacename As String = ""
                Dim foldername As String = ""
                ' On a 64-bit machine the ARX file name gets the "x64" suffix, so R21 gives
                ' PSPlace21x64.arx.
                If Processor = "x86" Then
                    regKey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(regver)
                    regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).OpenSubKey(regkey)
                Else
                    regKey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64).OpenSubKey(regver)
                    regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64).OpenSubKey(regkey)
                    suffix = "x64"
                End If

                ' Nothing is changed for a release unless its machine-wide key exists and the user
                ' has a Profiles key for it, which AutoCAD writes when the user first starts it.
                If Not regKey1 Is Nothing AndAlso Not regKey2 Is Nothing Then
                    ' At most one of these tests matches a given entry; an entry that matches none
                    ' keeps an empty folder and file name.
                    If regver.Contains("R22.") Then
                        psplacename = "PSPlace22" & suffix & ".arx"
                        foldername = d22.TrimEnd("\")
                    End If
                    If regver.Contains("R21.") Then
                        psplacename = "PSPlace21" & suffix & ".arx"
                        foldername = d21.TrimEnd("\")
                    End If
                    If regver.Contains("R20.1") Then
                        psplacename = "PSPlace20" & suffix & ".arx"
                        foldername = d2015.TrimEnd("\")
                    End If
                    If regver.Contains("R20.0") Then
                        psplacename = "PSPlace20" & suffix & ".arx"
                        foldername = d2015.TrimEnd("\")
                    End If

                    If regver.Contains("R18.") Then
                        psplacename = "PSPlace18" & suffix & ".arx"
                        foldername = d2010.TrimEnd("\")
                    End If

                    If regver.Contains("R19.") Then
                        psplacename = "PSPlace19" & suffix & ".arx"
                        foldername = d13.TrimEnd("\")
                    End If
                    ' The subkey names are read before regKey2 is closed; the variable is then
                    ' reused for each profile's General key.
                    Dim rkeys As String() = regKey2.GetSubKeyNames
                    regKey2.Close()
                    For Each regk As String In rkeys
                        If Processor = "x86" Then
                            regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).OpenSubKey(regkey & "\\" & regk & "\\" & "General", True)
                            regkey3 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).OpenSubKey(regkey & "\\" & regk & "\\" & "Variables", True)
                        Else
                            regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64).OpenSubKey(regkey & "\\" & regk & "\\" & "General", True)
                            regkey3 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).OpenSubKey(regkey & "\\" & regk & "\\" & "Variables", True)
                        End If

                        ' The same append rule as in AddPanelPath: "A;B" with folder "C:\X"
                        ' becomes "A;B;C:\X;", and a folder already present in any casing is left
                        ' alone.
                        Dim acadst As String = regKey2.GetValue("ACAD")

                        If acadst.ToUpper.Contains(foldername.ToUpper) = False Then
                            Dim newst As String = acadst & foldername & ";"
                            If acadst.EndsWith(";") = False Then
                                newst = acadst & ";" & foldername & ";"
                            End If
                            regKey2.SetValue("ACAD", newst)
                        End If
                        ' Only the R19.1, R20.0 and R20.1 entries get trusted paths; the literal
                        ' double backslashes in the key strings make these tests match whole
                        ' release segments.
                        If regver.Contains("\\R19.1\\") Or regver.Contains("\\R20.0\\") Or regver.Contains("\\R20.1\\") Then
                            Dim acadst2 As String = regkey3.GetValue("TRUSTEDPATHS")
                            ' acadst2 keeps the appended text, so each later check and write works
                            ' on the value with the earlier additions.
                            If newpath1 <> "" Then
                                If acadst2.ToUpper.Contains(newpath1.ToUpper) = False Then
                                    acadst2 &= newpath1
                                    regkey3.SetValue("TRUSTEDPATHS", acadst2)
                                End If
                            End If

                            If trustedpath2 <> "" Then
                                If acadst2.ToUpper.Contains(trustedpath2.ToUpper) = False Then
                                    acadst2 &= trustedpath2
                                    regkey3.SetValue("TRUSTEDPATHS", acadst2)
                                End If
                            End If

                            If trustedpath1 <> "" Then
                                If acadst2.ToUpper.Contains(trustedpath1.ToUpper) = False Then
                                    acadst2 &= trustedpath1
                                    regkey3.SetValue("TRUSTEDPATHS", acadst2)
                                End If
                            End If
                        End If
                        regKey2.Close()
                        If Not regkey3 Is Nothing Then regkey3.Close()
                    Next

                    ' CreateSubKey opens the Applications\PSPlace key if it exists or creates it,
                    ' so running again overwrites the same three values.
                    If Processor = "x86" Then
                        regkey4 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).CreateSubKey(appkey)
                    Else
                        regkey4 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64).CreateSubKey(appkey)
                        suffix = "x64"
                    End If
                    regkey4.SetValue("DESCRIPTION", "PSPLACE", RegistryValueKind.String)
                    regkey4.SetValue("LOADCTRLS", "2", RegistryValueKind.DWord)
                    ' For example, with an R21 folder of "C:\X\" on a 64-bit machine, the loader
                    ' becomes "C:\X\PSPlace21x64.arx"; the trailing backslash was trimmed above.
                    regkey4.SetValue("LOADER", foldername & "\" & psplacename, RegistryValueKind.String)
                End If
                ' Keys stay Nothing when the release key is missing, so only the opened ones are
                ' closed.
                Try
                    If Not regkey4 Is Nothing Then regkey4.Close()
                    If Not regKey1 Is Nothing Then regKey1.Close()
                    If Not regKey2 Is Nothing Then regKey2.Close()
                Catch ex As Exception

                End Try


            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return 1
        End Try


        Return 0
    End Function

    ''' <summary>
    ''' Sets each release flag by opening every profile's General key read-only; it changes nothing
    ''' in the registry.
    ''' </summary>
    Public Shared Function Detect() As Integer
        Try
            ' All flags are cleared first, so a release removed since the last call reads False
            ' afterwards.
            R22 = False
            R21 = False
            R201 = False
            R20 = False
            R18 = False
            R19 = False
            ' The flags depend on acadlist, so the list is rebuilt before the scan.
            getreglist()

            For Each entry As String In acadlist
                Dim regkey As String = entry
                Dim profilekey As String = regkey & "\\Profiles"
                Dim regKey1 As RegistryKey = Nothing
                Dim regKey2 As RegistryKey = Nothing
                If Processor = "x86" Then
                    regKey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(regkey)
                    regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).OpenSubKey(profilekey)
                Else
                    regKey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64).OpenSubKey(regkey)
                    regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64).OpenSubKey(profilekey)
                End If

                ' A release the user has never started has no Profiles key and no profile.
                If Not regKey1 Is Nothing AndAlso Not regKey2 Is Nothing Then
                    Dim rkeys As String() = regKey2.GetSubKeyNames
                    regKey2.Close()
                    For Each regk As String In rkeys
                        If Processor = "x86" Then
                            regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).OpenSubKey(profilekey & "\\" & regk & "\\" & "General")
                        Else
                            regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64).OpenSubKey(profilekey & "\\" & regk & "\\" & "General")
                        End If

                        ' A flag is set only when a profile has a General key; a Profiles key with
                        ' no usable profile leaves the flag False.
                        If Not regKey2 Is Nothing Then
                            If profilekey.Contains("R22.") Then
                                R22 = True
                            End If
                            If profilekey.Contains("R21.") Then
                                R21 = True
                            End If
                            ' Both R20.1 and R20.0 profiles set the R20 flag.
                            If profilekey.Contains("R20.1") Then
                                R20 = True
                            End If
                            If profilekey.Contains("R20.0") Then
                                R20 = True
                            End If

                            If profilekey.Contains("R18.") Then
                                R18 = True
                            End If

                            If profilekey.Contains("R19.") Then
                                R19 = True
                            End If
                            regKey2.Close()


                        End If
                    Next
                End If
                If Not regKey1 Is Nothing Then regKey1.Close()
                If Not regKey2 Is Nothing Then regKey2.Close()

            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return 1
        End Try


        Return 0
    End Function

    ''' <summary>
    ''' Rebuilds acadlist with five product keys for each release from R22.0 down to R18.0; the
    ''' other methods take the release from the segment after "AutoCAD".
    ''' </summary>
    Public Shared Sub getreglist()
        ' Clearing first keeps repeated calls from adding the same entries again.
        acadlist.Clear()
        With acadlist
            'R22 Versions
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R22.0\\ACAD-1001:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R22.0\\ACAD-1004:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R22.0\\ACAD-1002:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R22.0\\ACAD-1005:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R22.0\\ACAD-1006:409")
            'R21 Versions
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R21.0\\ACAD-0001:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R21.0\\ACAD-0004:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R21.0\\ACAD-0002:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R21.0\\ACAD-0005:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R21.0\\ACAD-0006:409")

            'R20.1 Versions
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.1\\ACAD-F001:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.1\\ACAD-F004:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.1\\ACAD-F002:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.1\\ACAD-F005:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.1\\ACAD-F006:409")

            'R20.0 Versions
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.0\\ACAD-E001:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.0\\ACAD-E004:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.0\\ACAD-E002:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.0\\ACAD-E005:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R20.0\\ACAD-E006:409")
            'R19.1 Versions
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.1\\ACAD-D001:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.1\\ACAD-D004:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.1\\ACAD-D002:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.1\\ACAD-D005:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.1\\ACAD-D006:409")

            'R19.0 Versions
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.0\\ACAD-B001:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.0\\ACAD-B004:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.0\\ACAD-B002:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.0\\ACAD-B005:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R19.0\\ACAD-B006:409")
            'R18.2 Versions
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.2\\ACAD-A001:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.2\\ACAD-A004:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.2\\ACAD-A002:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.2\\ACAD-A005:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.2\\ACAD-A006:409")

            'R18.1 Versions
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.1\\ACAD-9001:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.1\\ACAD-9004:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.1\\ACAD-9002:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.1\\ACAD-9005:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.1\\ACAD-9006:409")

            'R18.0 Versions
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.0\\ACAD-8001:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.0\\ACAD-8004:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.0\\ACAD-8002:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.0\\ACAD-8005:409")
            .Add("SOFTWARE\\Autodesk\\AutoCAD\\R18.0\\ACAD-8006:409")
        End With


    End Sub

End Class
