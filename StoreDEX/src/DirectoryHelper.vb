''' <summary>
''' Folder rights for the AutoAdjuster's watched folder (Windows ACLs). A failure goes to the main log.
''' </summary>
Public NotInheritable Class DirectoryHelper
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Grants the Users group full control of the folder and what it holds.
    ''' </summary>
    Public Shared Sub SetFolderAccess(ByVal path As String)
        Try
            Dim di As New IO.DirectoryInfo(path)
            Dim ds As Security.AccessControl.DirectorySecurity = di.GetAccessControl
            ds.AddAccessRule(New Security.AccessControl.FileSystemAccessRule(New Security.Principal.SecurityIdentifier(Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing), _
                Security.AccessControl.FileSystemRights.FullControl, _
                Security.AccessControl.InheritanceFlags.ContainerInherit Or Security.AccessControl.InheritanceFlags.ObjectInherit, _
                Security.AccessControl.PropagationFlags.None, Security.AccessControl.AccessControlType.Allow))
            di.SetAccessControl(ds)
        Catch ex As Exception
            Log.WriteMainLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs a warning when the service account may not change files in the folder, counting what
    ''' the folder allows the account itself and the groups every service account belongs to.
    ''' </summary>
    Public Shared Sub CheckServiceDirectoryAccess(ByVal path As String, ByVal account As String)
        Try
            Dim ids() As Security.Principal.IdentityReference = { _
                New Security.Principal.NTAccount(account).Translate(GetType(Security.Principal.SecurityIdentifier)), _
                New Security.Principal.SecurityIdentifier(Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing), _
                New Security.Principal.SecurityIdentifier(Security.Principal.WellKnownSidType.AuthenticatedUserSid, Nothing), _
                New Security.Principal.SecurityIdentifier(Security.Principal.WellKnownSidType.WorldSid, Nothing)}
            Dim rights As Security.AccessControl.FileSystemRights = 0
            For Each r As Security.AccessControl.FileSystemAccessRule In New IO.DirectoryInfo(path).GetAccessControl.GetAccessRules(True, True, GetType(Security.Principal.SecurityIdentifier))
                If r.AccessControlType = Security.AccessControl.AccessControlType.Allow AndAlso Array.IndexOf(ids, r.IdentityReference) <> -1 Then rights = rights Or r.FileSystemRights
            Next
            If (rights And Security.AccessControl.FileSystemRights.Modify) <> Security.AccessControl.FileSystemRights.Modify Then
                Log.Write(IO.TextWriter.Null, "DirectoryHelper", "W"c, String.Format("{0} may not change files in {1}", account, path), True)
            End If
        Catch ex As Exception
            Log.WriteMainLog(ex)
        End Try
    End Sub
End Class
