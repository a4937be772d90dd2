Imports System.Runtime.InteropServices
Imports System.ServiceProcess

<System.ComponentModel.RunInstaller(True)> _
Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller
        Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller
        '
        'ServiceProcessInstaller1
        '
        Me.ServiceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalService
        Me.ServiceProcessInstaller1.Password = Nothing
        Me.ServiceProcessInstaller1.Username = Nothing
        '
        'ServiceInstaller1
        '
        Me.ServiceInstaller1.Description = "This service processes files to create 895 response files for StoreDex"
        Me.ServiceInstaller1.DisplayName = "AutoAdjuster Service"
        Me.ServiceInstaller1.ServiceName = "AutoAdjusterService"
        Me.ServiceInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

    End Sub
    Friend WithEvents ServiceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ServiceInstaller1 As System.ServiceProcess.ServiceInstaller

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub ServiceInstaller1_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles ServiceInstaller1.AfterInstall
        Try
            ServiceForAllUsers(ServiceInstaller1.ServiceName)
        Catch ex As Exception
        End Try
    End Sub

    Public Enum SERVICE_ACCESS As Integer
        STANDARD_RIGHTS_REQUIRED = 983040
        SERVICE_QUERY_CONFIG = 1
        SERVICE_CHANGE_CONFIG = 2
        SERVICE_QUERY_STATUS = 4
        SERVICE_ENUMERATE_DEPENDENTS = 8
        SERVICE_START = 16
        SERVICE_STOP = 32
        SERVICE_PAUSE_CONTINUE = 64
        SERVICE_INTERROGATE = 128
        SERVICE_USER_DEFINED_CONTROL = 256
        SERVICE_ALL_ACCESS = (STANDARD_RIGHTS_REQUIRED Or SERVICE_QUERY_CONFIG Or SERVICE_CHANGE_CONFIG Or SERVICE_QUERY_STATUS Or SERVICE_ENUMERATE_DEPENDENTS Or SERVICE_START Or SERVICE_STOP Or SERVICE_PAUSE_CONTINUE Or SERVICE_INTERROGATE Or SERVICE_USER_DEFINED_CONTROL)
    End Enum

    <DllImport("advapi32.dll", SetLastError:=True)> _
    Private Shared Function QueryServiceObjectSecurity(ByVal serviceHandle As SafeHandle, ByVal secInfo As System.Security.AccessControl.SecurityInfos, ByVal lpSecDesrBuf As Byte(), ByVal bufSize As UInteger, <Out()> ByRef bufSizeNeeded As UInteger) As Boolean

    End Function

    <DllImport("advapi32.dll", SetLastError:=True)> _
    Private Shared Function SetServiceObjectSecurity(ByVal serviceHandle As SafeHandle, ByVal secInfos As System.Security.AccessControl.SecurityInfos, ByVal lpSecDesrBuf As Byte()) As Boolean

    End Function

    Public Shared Sub ServiceForAllUsers(ByVal Name As String)
        Using sc As New ServiceController(Name)
            Dim dacl As Security.AccessControl.DiscretionaryAcl
            Dim success As Boolean

            Dim psd As Byte() = New Byte() {}
            Dim bufSizeNeeded As UInteger
            success = QueryServiceObjectSecurity(sc.ServiceHandle, System.Security.AccessControl.SecurityInfos.DiscretionaryAcl, psd, 0, bufSizeNeeded)
            If Not success Then
                Dim errorCode As Integer = Marshal.GetLastWin32Error()
                If errorCode = 122 Then 'ERROR_INSUFFICIENT_BUFFER //would expect this error
                    'set up the correctly sized buffer
                    ReDim psd(CInt(bufSizeNeeded) - 1)
                    'get data
                    success = QueryServiceObjectSecurity(sc.ServiceHandle, System.Security.AccessControl.SecurityInfos.DiscretionaryAcl, psd, bufSizeNeeded, bufSizeNeeded)
                Else
                    Throw New ApplicationException("error calling QueryServiceObjectSecurity() to get DACL for " + Name + " Service: error code=" + CStr(errorCode))
                End If
            End If
            If Not success Then Throw New ApplicationException("error calling QueryServiceObjectSecurity(2) to get DACL for " + Name + " Service: error code=" + CStr(Marshal.GetLastWin32Error()))
            Dim sd As New System.Security.AccessControl.RawSecurityDescriptor(psd, 0)
            'get dacl
            Dim racl As System.Security.AccessControl.RawAcl = sd.DiscretionaryAcl
            dacl = New System.Security.AccessControl.DiscretionaryAcl(False, False, racl)
            'add access
            dacl.AddAccess(System.Security.AccessControl.AccessControlType.Allow, New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing), CInt(SERVICE_ACCESS.SERVICE_QUERY_STATUS Or SERVICE_ACCESS.SERVICE_START Or SERVICE_ACCESS.SERVICE_STOP Or SERVICE_ACCESS.SERVICE_USER_DEFINED_CONTROL), System.Security.AccessControl.InheritanceFlags.None, System.Security.AccessControl.PropagationFlags.None)
            'write out dacl
            Dim DACLbytes(dacl.BinaryLength - 1) As Byte
            dacl.GetBinaryForm(DACLbytes, 0)
            Dim newdacl As New System.Security.AccessControl.RawAcl(DACLbytes, 0)
            'place new dacl in sd
            sd.DiscretionaryAcl = newdacl
            'write out sd
            Dim sdBytes(sd.BinaryLength - 1) As Byte
            sd.GetBinaryForm(sdBytes, 0)
            success = SetServiceObjectSecurity(sc.ServiceHandle, Security.AccessControl.SecurityInfos.DiscretionaryAcl, sdBytes)
            If Not success Then Throw New ApplicationException("error calling SetServiceObjectSecurity() for " + Name + " Service: error code=" + CStr(Marshal.GetLastWin32Error()))
        End Using
    End Sub

End Class
