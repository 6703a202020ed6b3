''' <summary>The rules the jobs rest on: INI semantics, Delfile's answer and CheckPerm.</summary>
Public Class RulesTests

    <Fact>
    Public Sub Ini_CaseDefaultsDeletionsNumbersAndCreation()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "sub", "x.ini")
        Assert.Equal("dflt", ReadINI(file, "S", "K", "dflt"))
        Assert.False(IO.File.Exists(file))
        WritePrivateProfileString("Sec", "Path", "C:\A", file)
        WritePrivateProfileString("Sec", 2, 5, file)
        WritePrivateProfileString("Other", "Keep", "1", file)
        Assert.Equal("C:\A", ReadINI(file, "SEC", "PATH", ""))
        Assert.Equal("5", ReadINI(file, "sec", 2, ""))
        Assert.Equal("dflt", ReadINI(file, "Sec", "Missing", "dflt"))
        WritePrivateProfileString("sec", "PATH", "C:\B", file)
        Assert.Equal("C:\B", ReadINI(file, "Sec", "Path", ""))
        WritePrivateProfileString("Sec", "path", Nothing, file)
        Assert.Equal("gone", ReadINI(file, "Sec", "Path", "gone"))
        Assert.Equal("5", ReadINI(file, "Sec", "2", ""))
        WritePrivateProfileString("SEC", Nothing, Nothing, file)
        Assert.Equal("gone", ReadINI(file, "Sec", "2", "gone"))
        Assert.Equal({"[Other]", "Keep=1"}, IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Public Sub Delfile_TrueWhenTheFileIsGone_AlsoWhenItNeverWasThere()
        Dim file = IO.Path.GetTempFileName()
        Assert.True(Delfile(file))
        Assert.False(IO.File.Exists(file))
        Assert.True(Delfile(file))
    End Sub

    <Fact>
    Public Sub CheckPerm_TriesTheAccess_MissingFileHasNone()
        Dim check As New CheckPerm With {.AccessMask = frmMain.FileAccessType.FILE_GENERIC_WRITE, .Path = IO.Path.GetTempFileName()}
        IO.File.WriteAllText(check.Path, "keep")
        Assert.True(check.HasAccess)
        Assert.Equal("keep", IO.File.ReadAllText(check.Path))
        check.Path = IO.Path.GetTempPath()
        Assert.False(check.HasAccess)
        check.Path &= "missing-" & Guid.NewGuid().ToString("N")
        Assert.False(check.HasAccess)
    End Sub

End Class
