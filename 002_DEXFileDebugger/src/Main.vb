' Displays a DEX text file in a rich text box, with a zero-padded line-number header on each line,
' and runs DSDexSchema.TestDexFile over it while reporting progress and errors. Setting File
' records the path in the recent-files setting, retitles the window and calls LoadFileText.
' LoadFileText sets Loading, which subscribes to the shared SegmentTested, ErrorFound and
' ScanField events for the length of the test and unsubscribes afterwards. Errors collect in
' m_errs, which is bound to the grid. Clicking a grid row, or a ScanField event, moves the
' selection through GoToLine, which uses MarkedLine to insert or remove the " >" marker and shifts
' character offsets to match.
Imports StoreDEX
Imports System.IO

Public Class Main

    ''' <summary>
    ''' Flags for the kernel32 SetErrorMode call; only SEM_FAILCRITICALERRORS is passed below.
    ''' </summary>
    Public Enum ErrorModes As UInt32
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum
    Public Declare Function SetErrorMode Lib "kernel32" _
    (ByVal uMode As ErrorModes) As ErrorModes

    ''' <summary>
    ''' Each startup call is wrapped in a Try, so that a failure such as a missing kernel32 entry
    ''' point does not stop the form from opening.
    ''' </summary>
    Public Shared Sub Main(ByVal args() As String)
        Try
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
            'Swallow
        End Try

        Try
            'Turn on visual styles
            Application.EnableVisualStyles()
        Catch ex As Exception
            'Swallow
        End Try

        ' The first argument, if there is one, is the file to open; an empty string fails
        ' File.Exists, so the form opens with no text loaded.
        Dim f As String = String.Empty
        If args.Length > 0 Then
            f = args(0)
        End If

        Application.Run(New Main(f))
    End Sub

    ''' <summary>
    ''' The grid is bound to m_errs before File is set, so errors raised during this first,
    ''' synchronous load already show in the grid; AutoGenerateColumns is off so only the designer
    ''' columns appear.
    ''' </summary>
    Public Sub New(ByVal f As String)
        MyBase.New()
        InitializeComponent()
        DGErr.AutoGenerateColumns = False
        DGErr.DataSource = m_errs
        Me.File = f
    End Sub


    Private m_file As String
    ''' <summary>
    ''' Digit count of the highest line number, used as the header width; for example, 1234 lines
    ''' gives 4.
    ''' </summary>
    Private m_pad As Integer

#Region " Title "
    Private Sub SetTitle()

        If System.IO.File.Exists(m_file) Then
            Me.Text = System.IO.Path.GetFileName(m_file) & " - Dex File Debugger"
        Else
            Me.Text = "Dex File Debugger"
        End If


    End Sub
#End Region

#Region " Text Loading "

    ''' <summary>
    ''' Reads the file twice: once through ReadToEnd to build the numbered display, then through a
    ''' fresh reader passed to TestDexFile, because the first reader has already been consumed. The
    ''' version label starts at the default and is replaced by whatever TestDexFile returns.
    ''' </summary>
    Private Sub LoadFileText()
        Me.Loading = True
        LblVersion.Text = DexVersion.Default.ToString
        If System.IO.File.Exists(m_file) Then


            Dim sl() As String
            Dim fr As System.IO.StreamReader = Nothing


            Try
                sl = System.IO.File.ReadAllLines(m_file)
            Catch ex As Exception
                'Dont worry about it, we will hanlde it in a second
            End Try

            Try
                fr = New System.IO.StreamReader(m_file)
            Catch ex As Exception
                ' The open failure goes through the schema's own error event, so it reaches the
                ' grid through the handler that Loading has just attached.
                DSDexSchema.OnErrorFound(New DSDexSchema.DexSchemaError(-1, 0, -1, "Could Not Open File '" & m_file & "': " & ex.Message, DSDexSchema.DexSchemaError.Kinds.Error))
            End Try

            If fr IsNot Nothing Then

                sl = DexLine.SplitDexTextLines(fr.ReadToEnd)

                ' Clears the marker while the old text is still present, so the setter does not
                ' edit text that is about to be replaced.
                Me.MarkedLine = 0
                m_pad = sl.Length.ToString.Length
                ' Under Mono SelectionFont fails after Clear unless the selection was at the start.
                Me.Txt.Select(0, 0)
                Me.Txt.Clear()
                ' Sets a tab stop at the font size times (m_pad + MarkWidth), so text lines up
                ' whether or not a line carries the marker; for example, a 10-point font with 120
                ' lines gives 10 * (3 + 2) = 50.
                Me.Txt.SelectionTabs = _
                    New Integer() {Me.Txt.SelectionFont.Size * (m_pad + MarkWidth)}

                ' Line numbers start at 1; DrawTextLine reads index i - 1.
                For i As Integer = 1 To sl.Length
                    DrawTextLine(sl, i)
                Next


                Try
                    fr.Close()
                Catch ex As Exception

                End Try

                Try
                    fr = New System.IO.StreamReader(m_file)
                Catch ex As Exception
                    DSDexSchema.OnErrorFound(New DSDexSchema.DexSchemaError(-1, 0, -1, "Could Not Open File '" & m_file & "': " & ex.Message, DSDexSchema.DexSchemaError.Kinds.Error))
                End Try
                If Not fr Is Nothing Then
                    ' Schema events fire during this call and update the progress bar, the error
                    ' grid and the selection.
                    LblVersion.Text = DSDexSchema.TestDexFile(fr)

                    Try
                        fr.Close()
                    Catch ex As Exception

                    End Try
                End If
            Else
                ' When the file cannot be opened, the display is emptied and the header width
                ' falls back to 1.
                ReDim sl(-1)
                Me.MarkedLine = 0
                m_pad = 1
                Me.Txt.Clear()
            End If
        End If


        ' Turning Loading off unsubscribes the handlers and sends the caret back to the top with
        ' no marker.
        Me.Loading = False
    End Sub

    ''' <summary>
    ''' Writes one display line as a highlighted header (for example "007" plus a tab, when m_pad is
    ''' 3) followed by the text in default colours. The colours are set before each AppendText
    ''' because appended text takes the current selection formatting.
    ''' </summary>
    Private Sub DrawTextLine(ByVal ln() As String, ByVal i As Integer)
        SetTxtLineHeader()
        Me.Txt.AppendText(i.ToString.PadLeft(m_pad, "0"c) & vbTab)
        SetTxtDefault()
        Me.Txt.AppendText(ln(i - 1) & vbCrLf)
    End Sub

    Private Sub SetTxtLineHeader()
        Me.Txt.SelectionBackColor = SystemColors.Highlight
        Me.Txt.SelectionColor = SystemColors.HighlightText
    End Sub

    Private Sub SetTxtDefault()
        Me.Txt.SelectionBackColor = SystemColors.Control
        Me.Txt.SelectionColor = SystemColors.ControlText
    End Sub
#End Region

#Region " Line Help "
    ''' <summary>
    ''' In a marked line, Mark sits between the digits and the tab; unmarked, the tab follows the
    ''' digits directly.
    ''' </summary>
    Private Const Mark As String = " >"
    Const MarkWidth As Integer = 2

    ''' <summary>
    ''' Zero means no line is marked. Setting the value removes the old marker by replacing Mark
    ''' plus the tab with a single tab, then inserts Mark before the new line's tab.
    ''' </summary>
    Private Property [MarkedLine]() As Integer
        Get
            Return m_ls
        End Get
        Set(ByVal value As Integer)
            If m_ls = value Then Exit Property

            Me.Txt.SuspendLayout()

            ' The user's selection is saved and restored afterwards, shifted by MarkWidth when it
            ' lies at or after the edited position, so the edits do not move it.
            Dim cp As Integer = Me.Txt.SelectionStart
            Dim cpl As Integer = Me.Txt.SelectionLength

            Dim ls As Integer = Me.MarkStart(m_ls)

            If ls > 0 Then
                Me.Txt.SelectionStart = ls
                Me.Txt.SelectionLength = MarkWidth
                If Me.Txt.SelectedText = Mark Then
                    Me.Txt.SelectionLength = MarkWidth + 1
                    Me.Txt.SelectedText = vbTab
                    If cp >= ls Then
                        cp = cp - MarkWidth
                    End If
                End If
            End If

            ls = Me.MarkStart(value)

            If ls > 0 Then
                m_ls = value
                Me.Txt.SelectionStart = ls
                Me.Txt.SelectionLength = MarkWidth
                If Me.Txt.SelectedText <> Mark Then
                    Me.Txt.SelectionLength = 0
                    Me.Txt.SelectedText = Mark
                    If cp >= ls Then
                        cp = cp + MarkWidth
                    End If
                End If
            Else
                ' A line with no text behind it leaves nothing marked.
                m_ls = 0
            End If

            Me.Txt.SelectionStart = cp
            Me.Txt.SelectionLength = cpl

            Me.Txt.ResumeLayout()


        End Set
    End Property

    Private m_ls As Integer = 0

    ''' <summary>
    ''' Character index of the first text character on line ln: the line start plus m_pad digits and
    ''' the tab, plus MarkWidth when the line is marked. For example, a line starting at 40 with
    ''' m_pad 3 and the marker gives 40 + 4 + 2 = 46. Returns 0 if the line does not exist.
    ''' </summary>
    Private ReadOnly Property [LineStart](ByVal ln As Integer) As Integer
        Get
            Dim ls As Integer = -1
            Try
                ls = Me.Txt.GetFirstCharIndexFromLine(ln - 1)
            Catch ex As Exception
                ls = -1
            End Try

            If ls = -1 Then Return 0

            ls = ls + (m_pad + 1)

            If Me.MarkedLine = ln Then
                ls = ls + MarkWidth
            End If

            Return ls
        End Get
    End Property
    ''' <summary>
    ''' Length of line ln's text, measured from the text start to two characters before the next
    ''' line's first character; returns 0 if the line is missing or the span is empty.
    ''' </summary>
    Private ReadOnly Property LineLength(ByVal ln As Integer) As Integer
        Get
            Dim ls As Integer = -1
            Dim ll As Integer = -1
            Try
                ls = Me.Txt.GetFirstCharIndexFromLine(ln - 1)
            Catch ex As Exception
                ls = -1
            End Try

            If ls = -1 Then Return 0

            ls = ls + m_pad
            If Me.MarkedLine = ln Then
                ls = ls + MarkWidth
            Else
                ls = ls + 1
            End If

            Try
                ll = Me.Txt.GetFirstCharIndexFromLine(ln)
            Catch ex As Exception
                Return 0
            End Try

            ' GetFirstCharIndexFromLine returns -1 past the last line, so the end of the text is
            ' used instead.
            If ll < 0 Then ll = Me.Txt.TextLength

            ll = ll - 2

            If ll > ls Then
                Return ll - ls
            Else
                Return 0
            End If

        End Get
    End Property
    ''' <summary>
    ''' Index just after the digits of line ln, where Mark is inserted or found; returns -1 if the
    ''' line does not exist.
    ''' </summary>
    Private ReadOnly Property [MarkStart](ByVal ln As Integer) As Integer
        Get
            Dim ls As Integer = -1
            Try
                ls = Me.Txt.GetFirstCharIndexFromLine(ln - 1)
            Catch ex As Exception
                ls = -1
            End Try

            If ls = -1 Then Return -1

            ls = ls + m_pad

            Return ls
        End Get
    End Property

    ''' <summary>
    ''' Marks line ln and selects len characters starting at offset start within its text; a
    ''' negative len selects the whole line, and ln &lt;= 0 clears the marker and puts the caret at
    ''' the top.
    ''' </summary>
    Private Sub GoToLine(ByVal ln As Integer, ByVal start As Integer, ByVal len As Integer)
        Me.MarkedLine = ln
        If ln <= 0 Then
            Me.Txt.SelectionStart = 0
            Me.Txt.SelectionLength = 0
        Else
            start = start + Me.LineStart(ln)
            If len < 0 Then len = Me.LineLength(ln)
            Me.Txt.SelectionStart = start
            Me.Txt.SelectionLength = len
        End If
        Me.Txt.ScrollToCaret()
    End Sub
#End Region

#Region " File Loading "
    ''' <summary>
    ''' Setting the path removes any earlier copy from the recent list, puts it first only if the
    ''' file exists, trims the list to LastFileCnt, saves the settings and then loads. The Finally
    ''' block restores the cursor even if loading throws.
    ''' </summary>
    Private Property [File]() As String
        Get
            Return m_file
        End Get
        Set(ByVal value As String)
            Me.Cursor = Cursors.WaitCursor
            Try

                m_file = value
                Me.LblPath.Text = value
                My.Settings.LastFiles.Remove(value)
                If System.IO.File.Exists(value) Then
                    My.Settings.LastFiles.Insert(0, value)
                End If
                While My.Settings.LastFiles.Count > My.Settings.LastFileCnt
                    My.Settings.LastFiles.RemoveAt(My.Settings.LastFiles.Count - 1)
                End While
                My.Settings.Save()
                SetTitle()
                LoadFileText()
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the recent-files submenu each time the File menu opens. Old Click handlers are
    ''' detached before the items are cleared.
    ''' </summary>
    Private Sub UpdateMenu()
        If My.Settings.LastFiles.Count > 0 Then
            Me.MuRec.Visible = True
            Dim n As Integer = 1
            For Each mi As ToolStripMenuItem In Me.MuRec.DropDownItems
                Try
                    RemoveHandler mi.Click, AddressOf MuRec_Click
                Catch ex As Exception

                End Try
            Next
            Me.MuRec.DropDownItems.Clear()
            For Each key As String In My.Settings.LastFiles
                Dim nu As String = Nothing
                ' Items 1 to 9 get their digit as the access key and item 10 gets "0"; later items
                ' have no access key.
                Select Case n
                    Case Is < 10
                        nu = "&" & n.ToString()
                    Case 10
                        nu = "1&0"
                    Case Else
                        nu = n.ToString
                End Select
                Dim mi As ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem(nu & " " & System.IO.Path.GetFileName(key))
                mi.ToolTipText = key
                If System.IO.File.Exists(key) Then
                    ' The icon is chosen by extension, and an error icon is shown for a path that
                    ' no longer exists.
                    Select Case System.IO.Path.GetExtension(key).ToUpper
                        Case ".894"
                            mi.Image = My.Resources._894
                        Case ".895"
                            mi.Image = My.Resources._895
                        Case ".TXT"
                            mi.Image = My.Resources.VSProject_genericfile
                        Case Else
                            mi.Image = My.Resources.VSProject_hiddenfile
                    End Select
                Else
                    mi.Image = My.Resources._Error
                End If
                mi.ImageTransparentColor = System.Drawing.Color.Magenta
                AddHandler mi.Click, AddressOf MuRec_Click
                Me.MuRec.DropDownItems.Add(mi)
                n += 1
            Next
        Else
            Me.MuRec.Visible = False
        End If
    End Sub

    Private Sub MuRec_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The item's tooltip holds the full path, which the menu text leaves out.
            Me.File = DirectCast(sender, ToolStripMenuItem).ToolTipText
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " DataLoad "
    ''' <summary>
    ''' Collected schema errors, bound to the grid and cleared at the start of each load.
    ''' </summary>
    Private m_errs As New ErrList

    Private m_load As Boolean = False
    ''' <summary>
    ''' The equality guard keeps the shared DSDexSchema events from being subscribed twice. While
    ''' true, the open and recent menus are disabled and the progress controls replace the path and
    ''' version labels.
    ''' </summary>
    Public Property [Loading]() As Boolean
        Get
            Return m_load
        End Get
        Set(ByVal value As Boolean)
            If m_load = value Then Exit Property
            m_load = value
            If value Then
                Me.PB.Value = 0
                Me.LblLoading.Text = "Testing File... "
                LblErr.Text = "No Errors Detected"
                m_errs.Clear()

                AddHandler DSDexSchema.SegmentTested, AddressOf OnSegmentTested
                AddHandler DSDexSchema.ErrorFound, AddressOf OnSchemaErrorFound
                AddHandler DSDexSchema.ScanField, AddressOf OnScanText
            Else
                RemoveHandler DSDexSchema.SegmentTested, AddressOf OnSegmentTested
                RemoveHandler DSDexSchema.ErrorFound, AddressOf OnSchemaErrorFound
                RemoveHandler DSDexSchema.ScanField, AddressOf OnScanText
                GoToLine(0, 0, 0)
            End If

            Me.MuOpen.Enabled = Not value
            Me.MuRec.Enabled = Not value
            Me.LblLoading.Visible = value
            Me.PB.Visible = value
            Me.LblSrc.Visible = Not value
            Me.LblVerLbl.Visible = Not value
            Me.LblPath.Visible = Not value
            Me.LblVersion.Visible = Not value

            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Keeps the progress maximum in step with TotalFileSegs and caps the value at it. DoEvents
    ''' lets the form repaint during the synchronous test.
    ''' </summary>
    Private Sub OnSegmentTested(ByVal line As DexLine)
        If Me.PB.Maximum <> DSDexSchema.TotalFileSegs Then
            Me.PB.Maximum = DSDexSchema.TotalFileSegs
        End If
        If line.LineNumber > Me.PB.Maximum Then Me.PB.Value = Me.PB.Maximum Else Me.PB.Value = line.LineNumber

        Me.LblLoading.Text = "Testing... Line " & PB.Value.ToString & " of " & PB.Maximum.ToString & ": '" & line.SegmentName & "' Tested."

        Me.StatusStrip1.Refresh()
        ' The progress bar fills the status strip space left after the label, with a minimum of 25
        ' pixels.
        Me.PB.Width = Math.Max(Me.StatusStrip1.DisplayRectangle.Width - LblLoading.Width, 25)

        Application.DoEvents()
    End Sub

    Private Sub OnSchemaErrorFound(ByVal err As DSDexSchema.DexSchemaError)
        m_errs.Add(err)
        LblErr.Text = "File Errors Detected: " & m_errs.Count
        LblErr.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Highlights the field being scanned, field i of the given line.
    ''' </summary>
    Private Sub OnScanText(ByVal dl As DexLine, ByVal i As Integer)
        Me.GoToLine(dl.LineNumber, dl.FieldStart(i), dl.FieldLength(i))
        Application.DoEvents()
    End Sub

    Private Sub Main_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.PB.Width = Math.Max(Me.StatusStrip1.DisplayRectangle.Width - LblLoading.Width, 25)
    End Sub

    Private Sub MuFile_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuFile.DropDownOpening
        UpdateMenu()
    End Sub
#End Region

#Region " Main Menu "
    Private Sub MuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuExit.Click
        Me.Close()
    End Sub

    Private Sub MuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuOpen.Click

        ' The dialog opens in the folder of the most recent file.
        If My.Settings.LastFiles.Count > 0 Then Me.OpenFileBox.InitialDirectory = System.IO.Path.GetDirectoryName(My.Settings.LastFiles(0))

        If Me.OpenFileBox.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Me.File = Me.OpenFileBox.FileName
        End If

    End Sub

    ''' <summary>
    ''' A click on the header row gives RowIndex -1; the lookup then throws, the Catch swallows it
    ''' and the handler exits. Any other row moves the selection to that error's line, start and
    ''' length.
    ''' </summary>
    Private Sub DGErr_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGErr.CellClick
        Dim r As DataGridViewRow = Nothing
        Try
            r = DGErr.Rows.Item(e.RowIndex)
        Catch ex As Exception

        End Try
        If r Is Nothing Then Exit Sub

        DGErr.CurrentCell = r.Cells(0)
        Dim e2 As DSDexSchema.DexSchemaError = DirectCast(r.DataBoundItem, DSDexSchema.DexSchemaError)
        GoToLine(e2.Line, e2.Start, e2.Length)
        e2 = Nothing

    End Sub

#End Region


End Class
