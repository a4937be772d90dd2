''' <summary>
''' Example of the setup host's part for VistaInstaller, which Mono's installutil does not do: it
''' gives the installer a Context whose "DIR" is the first argument, then raises Committed as the
''' host's Commit would (Mono's Installer.Commit raises none, so OnCommitted is called directly).
''' </summary>
Public Module Host
    Sub Main(ByVal args() As String)
        Dim inst As New VistaInstaller.VistaInstaller
        inst.Context = New InstallContext
        inst.Context.Parameters("DIR") = args(0)
        GetType(Installer).GetMethod("OnCommitted", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(inst, New Object() {New Hashtable})
    End Sub
End Module
