' Stand-in for the Windows share logon (net use with credentials), which this machine doesn't
' have: a folder on this machine stands in for the share.
Namespace UNCAccessWithCredentials

    Public Class UNCAccessWithCredentials
        Implements IDisposable

        ''' <summary>
        ''' True when the share can be reached. User, domain and password are not checked.
        ''' </summary>
        Public Function NetUseWithCredentials(ByVal UNCPath As String, ByVal User As String, ByVal Domain As String, ByVal Password As String) As Boolean
            Return IO.Directory.Exists(UNCPath)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
