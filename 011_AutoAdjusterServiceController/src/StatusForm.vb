' Shows a status window for the service controller: an icon and a status line, plus settings for a
' watched folder path and a delay in milliseconds. Settings come from AutoAdjuster.ini in the
' startup folder and are written back only after the user changes them and presses OK. Saving
' raises the shared PathChanged event with the new path and delay. Other threads push status
' through DoUpdate, which caches the value so the next window created also shows it.
Option Strict On
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports System.IO

Public Class StatusForm

    Private Shared This As StatusForm
    Private filepath As String = String.Empty
    ''' <summary>
    ''' Fallback delay in milliseconds, used when the ini value is missing or unparsable.
    ''' </summary>
    Private filedelay As Integer = 5000
    Private ready As Boolean = False
    ''' <summary>
    ''' Set only by user edits, so OK with no changes writes nothing.
    ''' </summary>
    Private dirty As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' Set before the spinner is assigned below; that assignment does not mark the form dirty
        ' because the value already equals filedelay.
        ready = True
        ReadIni()
        UpdateStatus(CType(mIcon, Icon), CStr(mStatus))
        LblPath.Text = filepath
        If filedelay <= 0 Then filedelay = 5000
        ' Rounds down to whole hundreds, e.g. 5250 becomes 5200, then clamps to the spinner's
        ' range.
        filedelay = (filedelay \ 100) * 100
        If filedelay > nudDelay.Maximum Then
            filedelay = Convert.ToInt32(nudDelay.Maximum)
        ElseIf filedelay < nudDelay.Minimum Then
            filedelay = Convert.ToInt32(nudDelay.Minimum)
        End If
        nudDelay.Value = filedelay
    End Sub

    Private Function ReadIni() As Boolean
        Dim x() As String = Nothing
        Try
            ' Line one of the ini holds the path and line two the delay; any missing or bad line
            ' falls back to its default.
            x = Split(File.ReadAllText(Path.Combine(Application.StartupPath, "AutoAdjuster.ini")).Trim, vbCrLf)
        Catch ex As Exception
            Return False
        End Try
        Try : filepath = x(0) : Catch ex As Exception : filepath = String.Empty : End Try
        Try : filedelay = CInt(x(1)) : Catch ex As Exception : filedelay = 5000 : End Try
        Return True
    End Function

    Private Sub WriteIni()
        Try : File.WriteAllText(Path.Combine(Application.StartupPath, "AutoAdjuster.ini"), filepath & vbCrLf & filedelay.ToString & vbCrLf) : Catch ex As Exception : MsgBox("AutoAdjuster.ini failed to save: " & ex.Message) : End Try
        ' Exceptions thrown by PathChanged handlers are swallowed, so the form still closes.
        Try : RaiseEvent PathChanged(filepath, filedelay) : Catch ex As Exception : End Try
    End Sub

    '///////////////
    'Core functions
    '///////////////

    Public Shared Sub Go()
        Try
            This = New StatusForm
            ' Runs the form's message loop on the calling thread and returns when the form closes.
            Application.Run(This)
        Catch ex As Exception

        Finally
            'dispose
            This.Dispose()
            This = Nothing
        End Try
    End Sub

    Public Sub SafeUpdate(ByVal Image As Icon, ByVal status As String)
        If Me.InvokeRequired Then
            ' BeginInvoke does not wait: the caller may be the main thread restarting the service
            ' for this form's own blocked PathChanged call.
            Me.BeginInvoke(New Action(Of Icon, String)(AddressOf UpdateStatus), Image, status)
        Else
            UpdateStatus(Image, status)
        End If
    End Sub

    Private Sub UpdateStatus(ByVal Image As Icon, ByVal status As String)
        If Not Image Is Nothing Then
            Me.Icon = Image
            PB.BackgroundImage = Image.ToBitmap
        Else
            PB.BackgroundImage = Nothing
        End If
        PB.Refresh()
        LblStatus.Text = status
        LblStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Last status pushed through DoUpdate, kept shared so a new form shows it on creation.
    ''' </summary>
    Private Shared mIcon As Object = My.Resources.services
    Private Shared mStatus As Object = String.Empty
    Private Sub BtOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOk.Click
        If dirty Then WriteIni()
        Me.Close()
    End Sub

    Public Shared Sub DoUpdate(ByVal Image As Icon, ByVal status As String)
        mIcon = Image
        mStatus = status
        If This IsNot Nothing Then
            ' Safe from any thread because SafeUpdate marshals the update onto the UI thread.
            If Not This.IsDisposed Then This.SafeUpdate(CType(mIcon, Icon), CStr(mStatus))
        End If
    End Sub

    Private Sub BtBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtBrowse.Click
        ' Opens the dialog at the current folder only if it still exists.
        If Not String.IsNullOrEmpty(filepath) AndAlso Directory.Exists(filepath) Then BrowseBox.SelectedPath = filepath
        If BrowseBox.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim path As String = BrowseBox.SelectedPath
            If Not String.IsNullOrEmpty(path) Then
                If Directory.Exists(path) Then
                    'valid
                    If filepath = path Then
                        'no change
                    Else
                        'new path
                        filepath = path
                        LblPath.Text = path
                        dirty = True
                    End If
                Else
                    'invalid
                End If
            Else
                'invalid
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared, so handlers attach without holding a form instance.
    ''' </summary>
    Public Shared Event PathChanged(ByVal path As String, ByVal delay As Integer)

    Private Sub nudDelay_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudDelay.ValueChanged
        If ready AndAlso filedelay <> nudDelay.Value Then
            filedelay = Convert.ToInt32(nudDelay.Value)
            dirty = True
        End If
    End Sub

End Class
