' Lists each path in frmMain.myfilearray in a grid showing whether it exists and whether the
' current domain user has generic write access to it, and lets the user act on the selected path.
' RefreshGrid rebuilds every row from scratch. It runs on load and after each action that changes
' a file. The double-click and menu handlers all take the path from the first cell of the first
' selected row. The properties action calls the shell's ShellExecuteEx using the marshaled
' structure and constants declared here.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Runtime.InteropServices

Public Class frmFileChk
	Private Sub frmFileChk_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
		Me.Text = Me.Text & " - " & Environment.UserDomainName & "\" & Environment.UserName


		RefreshGrid()
	End Sub

	Public Sub RefreshGrid()
		DataGridView1.Rows.Clear()
		For Each item As String In frmMain.myfilearray
			' Both flags are Strings set from Booleans, so the grid cells get the text "True" or
			' "False". If a check throws, its Try leaves the flag at "False".
			Dim chkExists As String = False
			Dim chkpermissions As String = False

			Try
				If IO.File.Exists(item) Then
					chkExists = True
				End If
			Catch

			End Try
			Try
				Dim myperm As New CheckPerm
				myperm.UserName = Environment.UserDomainName & "\" & Environment.UserName
				' FILE_GENERIC_WRITE works out to 0x20000 + 2 + 0x100 + 0x10 + 4 + 0x100000 =
				' 0x120116, the rights asked for in the write check.
				myperm.AccessMask = FileAccessType.FILE_GENERIC_WRITE
				myperm.Path = item
				If myperm.HasAccess Then
					chkpermissions = True
				End If

			Catch

			End Try

			Dim myrow As New DataGridViewRow
			myrow.CreateCells(DataGridView1)

			myrow.SetValues(item, chkExists, chkpermissions)
			myrow.Resizable = DataGridViewTriState.False

			' A row is highlighted when either check fails, so missing and unwritable paths stand
			' out the same way.
			If chkpermissions = False Or chkExists = False Then
				myrow.DefaultCellStyle.BackColor = Color.Maroon
				myrow.DefaultCellStyle.ForeColor = Color.White
			End If

			DataGridView1.Rows.Add(myrow)
		Next
	End Sub

	''' <summary>
	''' Returns True as soon as the folder's access list (explicit and inherited rules together)
	''' holds any Allow rule, whatever account or rights it names. Any exception, including being
	''' denied the access list itself, yields False.
	''' </summary>
	Function chkfolderwrite(ByVal myfolder As String) As Boolean
		Dim myaccess As Boolean = False
		Try
			Dim rules As AuthorizationRuleCollection = Directory.GetAccessControl(myfolder).GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount))
			For Each rule As FileSystemAccessRule In rules
				If rule.AccessControlType = AccessControlType.Allow Then
					myaccess = True
					Exit For
				End If
			Next
		Catch UnauthExc As System.UnauthorizedAccessException
			myaccess = False
		Catch ex As Exception
			myaccess = False
		End Try

		Return myaccess
	End Function

	''' <summary>
	''' With full-row selection the double-clicked row is SelectedRows(0).
	''' </summary>
	Private Sub DataGridView1_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
		Try
			Dim mylocation As String = DataGridView1.SelectedRows(0).Cells(0).Value
			Process.Start(mylocation)
		Catch ex As Exception
			MsgBox(ex.ToString)
		End Try

	End Sub

	''' <summary>
	''' Field order and types follow the Win32 SHELLEXECUTEINFO layout, because the structure is
	''' passed by reference to ShellExecuteEx. The LPTStr strings match the Auto character set of
	''' that declaration.
	''' </summary>
	Public Structure SHELLEXECUTEINFO
		Public cbSize As Int32
		Public fMask As Int32
		Public hwnd As IntPtr
		<MarshalAs(UnmanagedType.LPTStr)>
		Public lpVerb As String
		<MarshalAs(UnmanagedType.LPTStr)>
		Public lpFile As String
		<MarshalAs(UnmanagedType.LPTStr)>
		Public lpParameters As String

		<MarshalAs(UnmanagedType.LPTStr)>
		Public lpDirectory As String

		Public nShow As Int32
		Public hInstApp As IntPtr
		Public lpIDList As IntPtr
		<MarshalAs(UnmanagedType.LPTStr)>
		Public lpClass As String
		Public hkeyClass As IntPtr
		Public dwHotKey As Int32
		Public hIcon As IntPtr
		Public hProcess As IntPtr
	End Structure

	''' <summary>
	''' Win32 access-right bits. The parts summed in each composite are disjoint bits, so + gives
	''' the same result as a bitwise Or; for example FILE_ALL_ACCESS is 0xF0000 + 0x100000 + 0x1FF =
	''' 0x1F01FF.
	''' </summary>
	Public Enum FileAccessType
		DELETE = &H10000
		READ_CONTROL = &H20000
		WRITE_DAC = &H40000
		WRITE_OWNER = &H80000
		SYNCHRONIZE = &H100000

		STANDARD_RIGHTS_REQUIRED = &HF0000

		''' <summary>
		''' These three standard-rights values all equal READ_CONTROL.
		''' </summary>
		STANDARD_RIGHTS_READ = &H20000
		STANDARD_RIGHTS_WRITE = &H20000
		STANDARD_RIGHTS_EXECUTE = &H20000

		STANDARD_RIGHTS_ALL = &H1F0000

		SPECIFIC_RIGHTS_ALL = &HFFFF

		ACCESS_SYSTEM_SECURITY = &H1000000
		MAXIMUM_ALLOWED = &H2000000

		FILE_READ_DATA = 1
		FILE_WRITE_DATA = 2
		FILE_APPEND_DATA = 4
		FILE_READ_EA = 8
		FILE_WRITE_EA = 16
		FILE_EXECUTE = 32
		FILE_READ_ATTRIBUTES = 128
		FILE_WRITE_ATTRIBUTES = 256

		FILE_ALL_ACCESS = STANDARD_RIGHTS_REQUIRED + SYNCHRONIZE + &H1FF

		FILE_GENERIC_READ = STANDARD_RIGHTS_READ + FILE_READ_DATA + FILE_READ_ATTRIBUTES + FILE_READ_EA + SYNCHRONIZE
		FILE_GENERIC_WRITE = STANDARD_RIGHTS_WRITE + FILE_WRITE_DATA + FILE_WRITE_ATTRIBUTES + FILE_WRITE_EA + FILE_APPEND_DATA + SYNCHRONIZE
		FILE_GENERIC_EXECUTE = STANDARD_RIGHTS_EXECUTE + FILE_READ_ATTRIBUTES + FILE_EXECUTE + SYNCHRONIZE
	End Enum

	Private Declare Auto Function ShellExecuteEx Lib "Shell32" (ByRef lpExecInfo As SHELLEXECUTEINFO) As Boolean

	Const SEE_MASK As UInt32 = &HC
	Const SEE_MASK_INVOKEIDLIST As Int32 = &HC
	Const SEE_MASK_NOCLOSEPROCESS As Int32 = &H40
	Const SEE_MASK_FLAG_NO_UI As Int32 = &H400

	Public Function ShowProperties(ByVal FileName As String, ByVal OwnerhWnd As Long) As Boolean
		Dim info As New SHELLEXECUTEINFO
		' cbSize must hold the structure's marshaled size for the shell to accept it.
		info.cbSize = Marshal.SizeOf(info)
		' 0x40 Or 0x400 Or 0xC = 0x44C. The invoke-ID-list bit lets the "properties" verb open the
		' shell properties dialog, and the no-UI bit stops the shell from showing error dialogs.
		info.fMask = SEE_MASK_NOCLOSEPROCESS Or SEE_MASK_FLAG_NO_UI Or SEE_MASK_INVOKEIDLIST
		info.lpVerb = "properties"
		info.lpFile = FileName
		info.hwnd = OwnerhWnd
		ShellExecuteEx(info)
		Return True
	End Function

	Private Sub PropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesToolStripMenuItem.Click
		ShowProperties(DataGridView1.SelectedRows(0).Cells(0).Value, Me.Handle)

	End Sub

	Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
		Try
			' File.Delete does not throw when the file is already gone. Any other failure is shown
			' in a message box.
			System.IO.File.Delete(DataGridView1.SelectedRows(0).Cells(0).Value)
			RefreshGrid()
		Catch ex As Exception
			MsgBox(ex.ToString)
		End Try

	End Sub

	Private Sub RefreshToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshToolStripMenuItem.Click
		RefreshGrid()
	End Sub

	Private Sub FileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileToolStripMenuItem.Click
		Try
			Dim mylocation As String = DataGridView1.SelectedRows(0).Cells(0).Value
			If Not System.IO.File.Exists(mylocation) Then
				' Creates an empty file, or empties an existing one by deleting and recreating it.
				' Dispose closes the stream File.Create returns, so the file is not held open when
				' RefreshGrid checks it again.
				System.IO.File.Create(mylocation).Dispose()
			Else
				System.IO.File.Delete(mylocation)
				System.IO.File.Create(mylocation).Dispose()
			End If
			RefreshGrid()
		Catch ex As Exception
			MsgBox(ex.ToString)
		End Try
	End Sub

	Private Sub FilleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilleToolStripMenuItem.Click
		Try
			Dim mylocation As String = DataGridView1.SelectedRows(0).Cells(0).Value
			' The shell opens the path with its associated application.
			Process.Start(mylocation)
		Catch ex As Exception
			MsgBox(ex.ToString)
		End Try

	End Sub

	Private Sub FolderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderToolStripMenuItem.Click
		Try
			Dim mylocation As String

			' Opens the folder that contains the selected path in the shell.
			mylocation = System.IO.Path.GetDirectoryName(DataGridView1.SelectedRows(0).Cells(0).Value)
			Process.Start(mylocation)
		Catch ex As Exception
			MsgBox(ex.ToString)
		End Try
	End Sub
End Class
