Imports System
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.ConstrainedExecution
Imports System.Security
Imports System.Security.Permissions
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Reflection
Imports System.ComponentModel
Imports System.Configuration.Install


''' <summary>
''' Grants the built-in Users group read and write on a key under HKEY_LOCAL_MACHINE\Software, in
''' both the 64-bit and 32-bit registry views. Each instance opens or creates one key in one view
''' and owns its handle until it is disposed.
''' </summary>
Public Class RegKeyFixer
    Implements IDisposable

    Private Declare Auto Function RegCreateKeyEx Lib "advapi32.dll" (ByVal hKey As IntPtr, _
                                                    ByVal lpSubKey As String, ByVal Reserved As Int32, _
                                                    ByVal lpClass As Int32, _
                                                    ByVal dwOptions As Int32, ByVal samDesired As Int32, _
                                                    ByVal lpSecurityAttributes As Int32, _
                                                    ByRef hkResult As IntPtr, _
                                                    ByRef lpdwDisposition As Int32) As Int32

    ''' <summary>
    ''' Predefined root handle, set by the shared constructor and passed as hKey so subkeys resolve
    ''' under HKEY_LOCAL_MACHINE.
    ''' </summary>
    Shared HKLM As IntPtr

    Dim m_handle As SafeHandle = Nothing
    ''' <summary>
    ''' Full key path, which RegistrySecurity uses together with the handle when it reads and
    ''' persists the rules.
    ''' </summary>
    Dim m_name As String


    Public Sub New(ByVal key As String, ByVal is64bit As Boolean)
        Dim disp As Int32
        Dim lret As Int32

        Dim lresulthandle As IntPtr = IntPtr.Zero
        ' Read, write and WRITE_DAC (&H40000), which SetAccessControl needs to persist the rule.
        Dim samDesired As Integer = &H6001F

        If is64bit Then
            ' &H100 or &H200 is added to pick the registry view, so the same key name reaches the
            ' 64-bit key or the 32-bit one.
            samDesired = &H100 Or &H6001F
        Else
            samDesired = &H200 Or &H6001F
        End If

        m_name = "HKEY_LOCAL_MACHINE\Software\" & key

        lret = RegCreateKeyEx(HKLM, _
                    "Software\" & key, _
                    0, _
                    0, _
                    0, _
                    samDesired, _
                    0, _
                    lresulthandle, _
                    disp)

        m_handle = NewSafeRegHandle(lresulthandle)
    End Sub


    ''' <summary>
    ''' SafeRegistryHandle is not public here, so it is built by reflection from the assembly that
    ''' holds SafeHandleZeroOrMinusOneIsInvalid. Passing True makes the wrapper own the handle.
    ''' </summary>
    Private Function NewSafeRegHandle(ByVal h As IntPtr) As SafeHandle
        Dim asm As System.Reflection.Assembly = GetType(Microsoft.Win32.SafeHandles. _
            SafeHandleZeroOrMinusOneIsInvalid).Assembly

        Dim handleType As Type = asm.GetType("Microsoft.Win32.SafeHandles.SafeRegistryHandle")

        Return DirectCast(Activator.CreateInstance(handleType, BindingFlags.CreateInstance Or _
            BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, _
            New Object() {h, True}, Nothing), SafeHandle)
    End Function


    ''' <summary>
    ''' Uses RegistrySecurity's non-public constructor to read the current security of the key
    ''' behind m_handle, because this class has no RegistryKey to call GetAccessControl on.
    ''' </summary>
    Private Function GetAccessControl(ByVal includeSections As AccessControlSections) As RegistrySecurity
        Return DirectCast(Activator.CreateInstance(GetType(RegistrySecurity), BindingFlags.CreateInstance Or
            BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, _
            New Object() {m_handle, m_name, includeSections}, Nothing), RegistrySecurity)
    End Function


    Private Sub SetAccessControl(ByVal rs As RegistrySecurity)
        ' Calls the non-public Persist to write rs back through the same handle. This needs the
        ' WRITE_DAC right the constructor requests.
        GetType(RegistrySecurity).GetMethod("Persist", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly Or BindingFlags.InvokeMethod).Invoke(rs, New Object() {m_handle, m_name})
    End Sub


    Private Sub SetAccessRule()
        Dim rs As RegistrySecurity = GetAccessControl(AccessControlSections.All)

        ' SetAccessRule replaces any existing Allow rule for Users rather than adding a second
        ' one. The inheritance flags carry the grant down to subkeys.
        rs.SetAccessRule(New RegistryAccessRule(New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, _
            Nothing), RegistryRights.ReadKey Or RegistryRights.WriteKey, _
                InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
                PropagationFlags.None, AccessControlType.Allow))

        SetAccessControl(rs)
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not m_handle Is Nothing Then
                    m_handle.Dispose()
                    m_handle = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    Shared Sub New()
        ' Runs once before any instance exists, so HKLM is ready when the constructor calls
        ' RegCreateKeyEx.
        HKLM = New IntPtr(&H80000002I)
    End Sub

    ''' <summary>
    ''' Opens the key once per view, 64-bit first, and disposes each one before the next, so both
    ''' views get the same rule.
    ''' </summary>
    Public Shared Sub FixKey(ByVal name As String)
        Using fixer As New RegKeyFixer(name, True)
            fixer.SetAccessRule()
        End Using

        Using fixer As New RegKeyFixer(name, False)
            fixer.SetAccessRule()
        End Using
    End Sub

End Class

<RunInstaller(True)> _
Public Class VistaInstaller
    Inherits Installer

    Public Sub New()
        MyBase.New()
    End Sub

    Dim m_ap As String = ""

    ''' <summary>
    ''' Runs after the install is committed. DIR from the host's context gives the application
    ''' folder, and the key name comes from the resource K.
    ''' </summary>
    Private Sub VistaInstaller_Committed(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.Committed
        AppPath = Me.Context.Parameters("DIR")

        FixKey(My.Resources.K)

        FixDirs(AppPath)
    End Sub

    Private Sub FixKey(ByVal name As String)
        Try
            ' Any exception is swallowed, so a failed registry change does not stop the folder
            ' step or the commit.
            RegKeyFixer.FixKey(name)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub FixDirs(ByVal d As String)
        Try
            MakeDir(d)
            ' Read only after MakeDir, because the directory must exist before its access control
            ' can be read.
            Dim di As DirectorySecurity = IO.Directory.GetAccessControl(d, AccessControlSections.All)

            ' Modify lets Users write and delete in the folder, and the inheritance flags pass
            ' this to the files and folders beneath it.
            di.SetAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, _
            Nothing), FileSystemRights.Modify, _
                InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
                PropagationFlags.None, AccessControlType.Allow))

            IO.Directory.SetAccessControl(d, di)
        Catch ex As Exception
        End Try
    End Sub

    Private Property AppPath() As String
        Get
            Return m_ap
        End Get
        Set(value As String)
            ' A trailing backslash is dropped, so "C:\App\" becomes "C:\App".
            m_ap = value.TrimEnd({"\"c})
        End Set
    End Property

    ''' <summary>
    ''' Creates missing ancestors first by recursion. For C:\A\B where only C:\ exists, it creates
    ''' C:\A and then C:\A\B. It stops at the first folder that exists, and errors are swallowed.
    ''' </summary>
    Private Sub MakeDir(ByVal path As String)
        If IO.Directory.Exists(path) Then
            Return
        End If


        Dim parent As String = IO.Path.GetDirectoryName(path)

        Try


            If parent <> path Then
                MakeDir(parent)
            End If

            IO.Directory.CreateDirectory(path)
        Catch ex As Exception
        End Try
    End Sub

End Class
