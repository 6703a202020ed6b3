' Stand-in for pmAccess, the outside licence-activation component that TechTools calls to add a
' licence. The real component can't be had here, so this one always refuses: it writes no
' licence file and returns False.
Public Class pmAccess

    Public Shared Function CheckAccessCodeVB(ByVal software As String, ByVal id As Integer) As Boolean
        Return False
    End Function

End Class
