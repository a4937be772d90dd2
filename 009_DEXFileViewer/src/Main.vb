' Main window of a viewer for DEX data. Main turns off critical-error boxes, takes the first
' command-line argument as a path and runs the form. The constructor binds the grids and the file
' list box to four list objects once, then LoadSession builds a DexSession and refills those lists
' from it each time a session is loaded. Selecting an invoice header filters the line list by its
' RecNum, selecting a record shows its text, and selecting a file shows its contents. Export
' writes the session as XML or tab text and remembers the folder and format in settings.
Partial Public Class Main

#Region "Critical Error Suppression"
    'Added to code to help suppress Microsoft windows critical errors (The Device is not ready and so forth)
    'from an "apparently open" removable media that was just removed from the system.
    <Flags()> _
Public Enum ErrorModes As UInteger
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

    ''' <summary>
    ''' Binds to the Windows SetErrorMode call, which returns the previous mode; Main discards that
    ''' value.
    ''' </summary>
    Public Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes
#End Region

    <STAThread()> _
    Public Shared Sub Main(ByVal args() As String)
        Dim file As String
        Try
            ' With SEM_FAILCRITICALERRORS, Windows returns the error to the caller instead of
            ' showing a message box. Any exception here is swallowed so startup continues.
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
        End Try
        Try
            Application.EnableVisualStyles()
        Catch ex As Exception
        End Try
        ' Only the first argument is used. With no arguments the path stays empty, and LoadSession
        ' then builds a session without a file.
        file = String.Empty
        If args.Length > 0 Then
            file = args(0)
        End If
        Application.Run(New Main(file))
    End Sub

    Public Sub New(ByVal file As String)
        InitializeComponent()
        Me.DGHead.AutoGenerateColumns = False
        Me.DGHead.DataSource = Me.m_invs
        Me.DGDetail.AutoGenerateColumns = False
        Me.DGDetail.DataSource = Me.m_lines
        Me.DGRecords.AutoGenerateColumns = False
        Me.DGRecords.DataSource = Me.m_recs
        ' Items show their Name, and SelectedValue returns FullName, which the selection handler
        ' reads as a path.
        Me.LBFiles.DataSource = Me.m_files
        Me.LBFiles.DisplayMember = "Name"
        Me.LBFiles.ValueMember = "FullName"
        LoadSession(file)
    End Sub

    Private Sub LoadSession(ByVal file As String)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Both Nothing and an empty string choose the parameterless DexSession.
        If String.IsNullOrEmpty(file) Then
            Me.sess = New StoreDEX.SimpleDex.DexSession
        Else
            Me.sess = New StoreDEX.SimpleDex.DexSession(file)
        End If
        Me.LblPath.Text = Me.sess.Path
        Me.LblFileCnt.Text = "F: " & Me.sess.FileCount
        Me.LblRecCnt.Text = "R: " & Me.sess.RecordCount
        Me.LblInvCnt.Text = "I: " & Me.sess.InvoiceCount
        LoadFiles()
        LoadRecords()
        LoadInvoices()
        ' Export is offered only when the session has at least one invoice.
        Me.ExportToolStripMenuItem.Enabled = Me.sess.InvoiceCount > 0
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub LoadFiles()
        ' Refilling the bound list raises SelectedIndexChanged. While this flag is set, the
        ' handler returns early instead of reading files.
        Me.loadingfiles = True
        Me.m_files.Set(Me.sess.Files)
        Me.loadingfiles = False
    End Sub

    Private Sub LoadRecords()
        Me.m_recs.Set(Me.sess.Records)
    End Sub

    Private Sub LoadInvoices()
        Me.m_invs.Set(Me.sess.Invoices)
        ' The line list is filled from the invoice list rather than from the session. It is
        ' narrowed later through RecNumFilter.
        Me.m_lines.Set(Me.m_invs)
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub LBFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LBFiles.SelectedIndexChanged
        If Me.loadingfiles Then
            Return
        End If
        If Me.LBFiles.SelectedIndex >= 0 Then
            Try
                ' Items are ListFile objects, so the path is the selected value, their "FullName".
                ' Any failure, such as a moved or locked file, just leaves the text box blank.
                Me.TxtFileInfo.Text = System.IO.File.ReadAllText(Me.LBFiles.SelectedValue.ToString)
            Catch ex As System.Exception
                Me.TxtFileInfo.Text = String.Empty
            End Try
        Else
            Me.TxtFileInfo.Text = String.Empty
        End If
    End Sub

    Private Sub NewSessionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewSessionToolStripMenuItem.Click
        ' The last opened folder is reused if it still exists; otherwise the dialog starts in the
        ' user's Personal folder.
        If System.IO.Directory.Exists(My.Settings.LastLoad) Then
            Me.OpenFileBox.InitialDirectory = My.Settings.LastLoad
        Else
            Me.OpenFileBox.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End If
        If Me.OpenFileBox.ShowDialog = Windows.Forms.DialogResult.OK Then
            LoadSession(Me.OpenFileBox.FileName)
            ' The folder is remembered only after a confirmed open, once the session has loaded.
            My.Settings.LastLoad = System.IO.Path.GetDirectoryName(Me.OpenFileBox.FileName)
            My.Settings.Save()
        End If
    End Sub

    Private Sub ExportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportToolStripMenuItem.Click
        If System.IO.Directory.Exists(My.Settings.LastExportFile) Then
            Me.SaveFileBox.InitialDirectory = My.Settings.LastExportFile
        Else
            Me.SaveFileBox.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End If
        ' The default name is a twelve-digit timestamp, two digits each for year, month, day,
        ' hour, minute and second.
        Me.SaveFileBox.FileName = Now.ToString("yyMMddHHmmss")
        ' A stored "xml" (any case) preselects filter 1; any other value preselects filter 2.
        If My.Settings.LastExt.ToLower = "xml" Then
            Me.SaveFileBox.FilterIndex = 1
        Else
            Me.SaveFileBox.FilterIndex = 2
        End If
        If Me.SaveFileBox.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim filename As String = Me.SaveFileBox.FileName
            Dim ext As String = System.IO.Path.GetExtension(filename)
            ' An extension is added only when none was typed. For example, "report" with filter 1
            ' becomes "report.xml".
            If String.IsNullOrEmpty(ext) Then
                If Me.SaveFileBox.FilterIndex = 1 Then
                    ext = "xml"
                    filename &= ".xml"
                Else
                    ext = "txt"
                    filename &= ".txt"
                End If
            End If
            Dim sw As IO.StreamWriter
            Try
                ' False means an existing file is overwritten. If opening fails, a message is
                ' shown and the settings are left unchanged.
                sw = New IO.StreamWriter(filename, False)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
                Exit Sub
            End Try
            ' ext is not empty here, so it is reset from FilterIndex and the selected filter
            ' decides the format. For example, "data.xml" saved with filter 2 is written as tab
            ' text.
            If Not String.IsNullOrEmpty(ext) Then
                If Me.SaveFileBox.FilterIndex = 1 Then
                    ext = "xml"
                Else
                    ext = "txt"
                End If
            End If
            Select Case ext
                Case "xml"
                    sess.ExportXmlFile(sw)
                    My.Settings.LastExt = "xml"
                Case Else
                    sess.ExportTabFile(sw)
                    My.Settings.LastExt = "txt"
            End Select
            ' Only the folder is stored, taken from the dialog's name rather than the extended
            ' one; both share the same directory.
            My.Settings.LastExportFile = IO.Path.GetDirectoryName(Me.SaveFileBox.FileName)
            My.Settings.Save()
        End If
    End Sub

    Private Sub DGHead_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGHead.CurrentCellChanged
        Try
            ' If there is no current row, or the row is not a DexInvoiceHeader, the cast throws
            ' and the filter is set to an empty string.
            Me.m_lines.RecNumFilter = CType(Me.DGHead.CurrentRow.DataBoundItem, StoreDEX.SimpleDex.DexInvoiceHeader).RecNum
        Catch ex As System.Exception
            Me.m_lines.RecNumFilter = String.Empty
        End Try
    End Sub

    Private Sub DGRecords_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGRecords.CurrentCellChanged
        Dim newrectext As String
        Try
            newrectext = CType(Me.DGRecords.CurrentRow.DataBoundItem, StoreDEX.SimpleDex.BaseDexRecord).Text
        Catch ex As Exception
            newrectext = String.Empty
        End Try
        ' The event fires on every cell change, so the text is reassigned only when a different
        ' record is selected.
        If newrectext <> Me.TxtRecord.Text Then Me.TxtRecord.Text = newrectext
    End Sub

    ''' <summary>
    ''' Replaced on every LoadSession. All four lists are refilled from it.
    ''' </summary>
    Private sess As StoreDEX.SimpleDex.DexSession

    ''' <summary>
    ''' These lists are bound once in the constructor and refilled with Set, so the bindings never
    ''' need to be redone.
    ''' </summary>
    Private m_files As New FileList
    Private m_recs As New RecordList
    Private m_invs As New InvoiceList
    Private m_lines As New LineList

    Private loadingfiles As Boolean = False

End Class
