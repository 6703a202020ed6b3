''' <summary>The rules the jobs rest on: Delfile's answer and CheckPerm.</summary>
Public Class RulesTests

    ''' <summary>
    ''' GetTempFileName creates the file, so the first call deletes it; the second finds nothing and
    ''' still returns True.
    ''' </summary>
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
        ' File.Exists is False for a folder, so HasAccess returns False before any open.
        Assert.False(check.HasAccess)
        check.Path &= "missing-" & Guid.NewGuid().ToString("N")
        Assert.False(check.HasAccess)
    End Sub

End Class
