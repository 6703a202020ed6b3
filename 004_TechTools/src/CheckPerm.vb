''' <summary>
''' Whether the current user has the rights AccessMask asks for on the file at Path. The access
''' itself is tried: the file is opened for reading, or for writing when AccessMask holds a write
''' right, and nothing is changed. A missing file has no access.
''' </summary>
Public Class CheckPerm
    Public Property UserName As String
    Public Property AccessMask As Integer
    Public Property Path As String

    Public ReadOnly Property HasAccess As Boolean
        Get
            Dim writeRights As Integer = frmMain.FileAccessType.FILE_WRITE_DATA Or frmMain.FileAccessType.FILE_APPEND_DATA
            Dim access As IO.FileAccess = If((AccessMask And writeRights) <> 0, IO.FileAccess.Write, IO.FileAccess.Read)
            Try
                If Not IO.File.Exists(Path) Then Return False
                Using fs As New IO.FileStream(Path, IO.FileMode.Open, access, IO.FileShare.ReadWrite)
                End Using
                Return True
            Catch
                Return False
            End Try
        End Get
    End Property
End Class
