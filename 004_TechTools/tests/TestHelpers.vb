<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Answers every modal dialog (MsgBox) that opens while it lives.</summary>
Friend Class DialogAnswer
    Implements IDisposable
    Private WithEvents _timer As New Timer With {.Interval = 100}
    Private ReadOnly _answer As DialogResult
    Public Count As Integer

    Public Sub New(ByVal answer As DialogResult)
        _answer = answer
        _timer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal Then
                Count += 1
                f.DialogResult = _answer
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class

Friend Module Fixture
    ''' Points every path the tools use into a new temporary folder and returns it.
    Function NewRoot() As String
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "techtools-" & Guid.NewGuid().ToString("N"))
        path_progdata = root & "\pd"
        path_windir = root & "\win"
        path_progfiles86 = root & "\pf"
        path_rsa = root & "\pd\Microsoft\Crypto\RSA"
        path_virtstore = root & "\VirtualStore"
        path_notify = root & "\pd\LanleVel\ProjectNotify"
        path_cat = root & "\pd\LanleVel\Data\Catalogs"
        path_cadcat = path_cat
        path_mfgsup = root & "\pd\LanleVel\Data\MfgSupportFiles"
        path_syms = root & "\pd\LanleVel\Data\Symbols"
        path_spec_code = root & "\pd\LanleVel\301.cfg"
        path_sym_code = root & "\pd\LanleVel\250.cfg"
        path_pswin4 = root & "\pd\LanleVel\PSwin4.ini"
        IO.Directory.CreateDirectory(root & "\pd\LanleVel")
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System").SetValue("EnableLUA", 1)
        Return root
    End Function

    ''' A new frmMain, loaded as the program loads it.
    Function ShowForm() As frmMain
        Dim frm As New frmMain
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    Sub Touch(ByVal path As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        IO.File.WriteAllText(path, "x")
    End Sub

    ''' Leaves the Data Permission Checker tab, selects it again and waits for the scan to end.
    Sub Scan(ByVal frm As frmMain)
        frm.TabControl1.SelectedTab = frm.TabPage1
        frm.TabControl1.SelectedTab = frm.TabPage4
        Dim until = Date.Now.AddSeconds(20)
        While frm.BackgroundWorker1.IsBusy AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' Runs a private handler of the form, as its event would.
    Sub Raise(ByVal frm As frmMain, ByVal handler As String, ByVal e As EventArgs)
        GetType(frmMain).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {frm, e})
    End Sub
End Module
