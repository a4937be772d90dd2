Public Class UIIcon

    'The intentional use of Control here is to pick up the context menu handlers.

    Delegate Sub DelQuit()
    Private m_qa As DelQuit = Nothing
    Private ic As String

    Public Sub New(ByVal qa As DelQuit)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_qa = qa
    End Sub

    Public Sub ShowIcon()
        Try
            Me.NI.Visible = True
        Catch ex As Exception

        End Try
    End Sub

    Public Sub HideIcon()
        Try
            Me.NI.Visible = False
        Catch ex As Exception

        End Try
    End Sub

    Public Property IconText() As String
        Get
            Return ic
        End Get
        Set(ByVal value As String)
            ' Setting the same text again leaves the tooltip untouched.
            If ic = value Then Exit Property
            ic = value
            SetFixedText("AutoAdjuster: " & value)
        End Set
    End Property
    Private Sub SetFixedText(ByVal value As String)
        ' The tray text must stay under 64 characters: longer text is cut to its first 60
        ' characters plus "...", 63 in all.
        If value.Length > 63 Then
            value = value.Substring(0, 60) & "..."
        End If
        Me.NI.Text = value
    End Sub

    Private Sub MuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuQuit.Click
        ' The quit delegate runs before Application.Exit so the owner can set its quit flag first.
        If m_qa IsNot Nothing Then m_qa.Invoke()
        Application.Exit()
    End Sub

    Private Sub NI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NI.Click
        ' A click opens the context menu at the cursor.
        Me.Mu.Show(Control.MousePosition)
    End Sub
End Class
