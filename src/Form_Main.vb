''' <summary>
''' Splits one file into numbered fragments of a chosen size, or joins such fragments back into one
''' file, with the copying done on a BackgroundWorker while the form shows progress.
''' Button_Start_Click picks the mode from the split radio button, asks for the source file and
''' destination folder, works out the fragment size in bytes into the fragmentSize field, sets the
''' working flag and starts the worker. BackgroundWorker1_DoWork then reads those dialog results and
''' that field back, so they must be set before RunWorkerAsync is called. configureControls maps the
''' working flag and mode onto the controls, and RunWorkerCompleted clears the flag again. Every
''' file operation sits in a loop that asks the user whether to retry after an exception, and the
''' fragment size and unit are kept in an ini file that is read on load and written on closing.
''' </summary>
Public Class Form_Main

    ''' <summary>
    ''' True from the moment a job is started until RunWorkerCompleted runs; configureControls uses
    ''' it to lock the inputs and Start while a job runs and to unlock Stop.
    ''' </summary>
    Private working As Boolean = False
    ''' <summary>
    ''' Bytes per fragment for a split, computed in Button_Start_Click and read by the worker; it
    ''' stays -1 until the first split is started.
    ''' </summary>
    Private fragmentSize As Long = -1

    ''' <summary>
    ''' Setting the unit index raises SelectedIndexChanged, so the maximum starts at the byte limit
    ''' before any saved values are applied.
    ''' </summary>
    Private Sub Form_Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Set ComboBox_FragmentSizeUnit to B
        Me.ComboBox_FragmentSizeUnit.SelectedIndex = 0

        ' The path is relative, so the ini file is looked up in the process's current directory;
        ' without it the defaults remain.
        If (IO.File.Exists("CALTADEX SAM.ini") = True) Then

            ' Yes in the error box runs the whole read again from the first line; No keeps
            ' whatever was applied before the exception.
            Dim repeat As Boolean = True
            While (repeat)

                Try
                    'Loading ini file
                    Using reader As New IO.StreamReader("CALTADEX SAM.ini")
                        ' The first line is the fragment size and the second the unit index, the
                        ' same order the closing handler writes them. The value is set while the
                        ' maximum is still the byte limit, and the unit index is applied
                        ' afterwards, which lowers the maximum to fit that unit. A line that does
                        ' not convert, or a value outside the control's range, throws and lands in
                        ' the retry prompt.
                        Me.NumericUpDown_FragmentSize.Value = reader.ReadLine()
                        Me.ComboBox_FragmentSizeUnit.SelectedIndex = reader.ReadLine()
                    End Using

                    repeat = False
                Catch ex As Exception
                    repeat = MessageBox.Show("Reading ini file failed." + vbCrLf + _
                                             "Windows threw this exception:" + vbCrLf + _
                                             ex.Message + vbCrLf + _
                                             "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                End Try

            End While

        End If

    End Sub

    ''' <summary>
    ''' Saves the current size and unit index on every close; if the user declines a retry the form
    ''' still closes without saving.
    ''' </summary>
    Private Sub Form_Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Dim repeat As Boolean = True
        While (repeat)

            Try
                'Save ini file
                Dim writer As New IO.StreamWriter("CALTADEX SAM.ini")
                ' Written as two lines, value then unit index, which is exactly what the load
                ' handler expects to read back.
                writer.WriteLine(Me.NumericUpDown_FragmentSize.Value)
                writer.WriteLine(Me.ComboBox_FragmentSizeUnit.SelectedIndex)
                writer.Close()

                repeat = False
            Catch ex As Exception
                repeat = MessageBox.Show("Saving ini file failed." + vbCrLf + _
                                         "Windows threw this exception:" + vbCrLf + _
                                         ex.Message + vbCrLf + _
                                         "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
            End Try

        End While

    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking, so switching to Merge also lands here
    ''' and refreshes the controls.
    ''' </summary>
    Private Sub RadioButton_Split_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_Split.CheckedChanged

        configureControls()

    End Sub

    ''' <summary>
    ''' Caps the size control so that value × 1024^index never exceeds Long.MaxValue, which keeps
    ''' the multiplication in Button_Start_Click from overflowing. Each unit step divides the cap by
    ''' 1024 with integer division; for example index 2 gives 9223372036854775807 \ 1024 \ 1024 =
    ''' 8796093022207. Index 0, or -1 when nothing is selected, runs no iterations and leaves the
    ''' cap at Long.MaxValue.
    ''' </summary>
    Private Sub ComboBox_FragmentSizeUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox_FragmentSizeUnit.SelectedIndexChanged

        'Limit NumericUpDown_FragmentSize to maximum possible length of long divided properly
        Dim tempMax As Long = Long.MaxValue
        For i As Integer = 1 To Me.ComboBox_FragmentSizeUnit.SelectedIndex
            tempMax = tempMax \ 1024
        Next
        Me.NumericUpDown_FragmentSize.Maximum = tempMax

    End Sub

    ''' <summary>
    ''' Only validates input and launches the worker; the actual copying happens in
    ''' BackgroundWorker1_DoWork.
    ''' </summary>
    Private Sub Button_Start_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Start.Click

        If (Me.RadioButton_Split.Checked = True) Then

            If (Me.OpenFileDialog_Split.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                Dim fileName As String = Me.OpenFileDialog_Split.FileName

                'Get file size
                Dim repeat As Boolean = True
                ' -1 is the marker for "size unknown": it survives only when the user declines the
                ' retry, and then nothing further happens.
                Dim fileSize As Long = -1
                While (repeat)
                    Try
                        Dim fileInfo As New IO.FileInfo(Me.OpenFileDialog_Split.FileName)
                        fileSize = fileInfo.Length
                        repeat = False
                    Catch ex As Exception
                        repeat = MessageBox.Show("Getting file size of" + vbCrLf + _
                                                 fileName + vbCrLf + _
                                                 "failed." + vbCrLf + _
                                                 "Windows threw this exception:" + vbCrLf + _
                                                 ex.Message + vbCrLf + _
                                                 "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                    End Try
                End While

                ' An empty file passes with 0 fragments; the worker then creates no fragment at
                ' all because its loop requires totalRead < fileSize.
                If (fileSize >= 0) Then

                    'Calculate fragment size
                    Me.fragmentSize = CType(Me.NumericUpDown_FragmentSize.Value, Long)
                    For i As Integer = 1 To Me.ComboBox_FragmentSizeUnit.SelectedIndex
                        Me.fragmentSize *= 1024
                    Next

                    'Compute resulting count of fragments
                    Dim fragmentNumber As Long = CType(Math.Ceiling(fileSize / Me.fragmentSize), Long)

                    ' The limit matches the three-digit suffix .001 to .999 that both the split
                    ' and merge code build with PadLeft(3).
                    If (fragmentNumber <= 999) Then

                        'Set directory for destination fragments
                        Dim fileNameFolderLength As Integer = fileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1
                        Me.FolderBrowserDialog1.SelectedPath = fileName.Substring(0, fileNameFolderLength)

                        ' Cancelling the folder dialog leaves working False and nothing is
                        ' started.
                        If (Me.FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                            'Switch to working state
                            Me.working = True
                            ' configureControls runs before the worker starts so Start is
                            ' disabled; a second RunWorkerAsync on a busy BackgroundWorker would
                            ' throw.
                            configureControls()
                            Me.ToolStripStatusLabel1.Text = "Splitting."

                            'Start working thread
                            Me.BackgroundWorker1.RunWorkerAsync()

                        End If

                    Else

                        MessageBox.Show("Your parameters would result in " + CType(fragmentNumber, String) + " fragments, but a maximum of 999 fragments is allowed.", Me.Text + " - Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                    End If

                End If

            End If

        Else

            ' Merge mode needs only the first fragment; the rest are found by name in DoWork.
            If (Me.OpenFileDialog_Merge.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                Dim fileName As String = Me.OpenFileDialog_Merge.FileName

                ' The worker strips the last four characters to get the base name, so this check
                ' guarantees those four characters are exactly ".001".
                If (fileName.EndsWith(".001") = True) Then

                    'Set directory for destination fragment
                    Dim fileNameFolderLength As Integer = fileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1
                    Me.FolderBrowserDialog1.SelectedPath = fileName.Substring(0, fileNameFolderLength)

                    If (Me.FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                        'Switch to working state
                        Me.working = True
                        configureControls()
                        Me.ToolStripStatusLabel1.Text = "Merging."

                        'Start working thread
                        Me.BackgroundWorker1.RunWorkerAsync()

                    End If

                Else

                    MessageBox.Show(fileName + vbCrLf + " is not a valid first fragment file (*.001).", Me.Text + " - Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Only requests cancellation; the worker notices it at its next loop check and finishes the
    ''' current chunk first.
    ''' </summary>
    Private Sub Button_Stop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Stop.Click

        'Cancel working thread
        BackgroundWorker1.CancelAsync()

    End Sub

    Private Sub LinkLabel_TL_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_TL.LinkClicked

        ' Hands the address to the shell, which opens it with the system's default handler.
        System.Diagnostics.Process.Start("http://www.author-site.example")

    End Sub

    ''' <summary>
    ''' Fragment size controls are enabled only when idle and in split mode; Stop is enabled exactly
    ''' when Start is not.
    ''' </summary>
    Private Sub configureControls()

        'set enabled state
        Me.Label_Mode.Enabled = Not working
        Me.RadioButton_Split.Enabled = Not working
        Me.RadioButton_Merge.Enabled = Not working
        Me.Label_FragmentSize.Enabled = Not working And Me.RadioButton_Split.Checked
        Me.NumericUpDown_FragmentSize.Enabled = Not working And Me.RadioButton_Split.Checked
        Me.ComboBox_FragmentSizeUnit.Enabled = Not working And Me.RadioButton_Split.Checked
        Me.Button_Start.Enabled = Not working
        Me.Button_Stop.Enabled = working

    End Sub

    ''' <summary>
    ''' Runs on the worker thread and reads the dialogs' results, the destination folder and the
    ''' fragmentSize field that Button_Start_Click set up before launching it.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        ' Shared flag for every retry loop below: True means keep going or retry, False means the
        ' user declined and the current loop and the ones around it should stop.
        Dim repeat As Boolean = True

        'Other methods should retry, break is "all right" (i.e. no error)
        Dim repeatAbort As Boolean = True

        '1 MB
        Dim buf(1048576 - 1) As Byte

        ' The mode is read again here, so it must not change while a job runs; configureControls
        ' disables the radio buttons for that reason.
        If (Me.RadioButton_Split.Checked = True) Then

            'Open whole file
            Dim fileName As String = Me.OpenFileDialog_Split.FileName
            Dim fileStream As IO.FileStream = Nothing
            ' As in Button_Start_Click, -1 remains only when the user declines to retry opening
            ' the source, and then no fragment is created.
            Dim fileSize As Long = -1
            While (repeat)
                Try
                    fileStream = New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, 1048576, IO.FileOptions.SequentialScan)
                    fileSize = fileStream.Length
                    repeat = False
                Catch ex As Exception
                    repeat = MessageBox.Show("Opening file" + vbCrLf + _
                                             fileName + vbCrLf + _
                                             "failed." + vbCrLf + _
                                             "Windows threw this exception:" + vbCrLf + _
                                             ex.Message + vbCrLf + _
                                             "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                End Try
            End While

            If (fileSize >= 0) Then

                'Set name of first fragment
                Dim fileNameFolderLength As Integer = fileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1
                ' Fragments go into the chosen folder and keep the source file's name, so a source
                ' named clip.bin produces clip.bin.001, clip.bin.002 and so on there.
                Dim baseName As String = Me.FolderBrowserDialog1.SelectedPath + IO.Path.DirectorySeparatorChar + fileName.Substring(fileNameFolderLength)
                Dim fragmentName As String

                Dim totalRead As Long = 0
                Dim fragmentCounter As Integer = 1

                'Read in each byte until end of file
                repeat = True
                ' One pass per fragment; it stops when the source is fully copied, when
                ' cancellation is requested, or when a declined retry left repeat False.
                While (repeat = True AndAlso totalRead < fileSize AndAlso BackgroundWorker1.CancellationPending = False)

                    'Open fragment (successively increase fragment number)
                    fragmentName = baseName + "." + CType(fragmentCounter, String).PadLeft(3, "0"c)
                    Dim fragmentStream As IO.FileStream = Nothing
                    While (repeat)
                        Try
                            ' CreateNew throws if a file of that name already exists, so existing
                            ' fragments are never overwritten; the prompt lets the user remove it
                            ' and retry.
                            fragmentStream = New IO.FileStream(fragmentName, IO.FileMode.CreateNew, IO.FileAccess.Write, IO.FileShare.None, 1048576, IO.FileOptions.SequentialScan)
                            repeat = False
                        Catch ex As Exception
                            repeat = MessageBox.Show("Creating file" + vbCrLf + _
                                                     fragmentName + vbCrLf + _
                                                     "failed." + vbCrLf + _
                                                     "Windows threw this exception:" + vbCrLf + _
                                                     ex.Message + vbCrLf + _
                                                     "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                        End Try
                    End While

                    ' Nothing means the user declined to retry the create; repeat is then False
                    ' and the outer loop ends.
                    If (fragmentStream IsNot Nothing) Then

                        Dim totalFragment As Long = 0

                        'If fragment is opened, write byte from fileStream until no more byte left or max length of fragment reached
                        repeat = True
                        ' Copies chunk by chunk until the fragment is full, the source is
                        ' exhausted, or the job is cancelled or abandoned.
                        While (repeat = True AndAlso totalRead < fileSize AndAlso totalFragment < Me.fragmentSize AndAlso BackgroundWorker1.CancellationPending = False)

                            'Read
                            Dim read As Integer = -1
                            While (repeat = True AndAlso repeatAbort)
                                Try
                                    ' The count is capped at what the fragment still needs, so a
                                    ' fragment never grows past fragmentSize: with 1500000-byte
                                    ' fragments the first read asks for 1048576 bytes and the
                                    ' second for 451424. The Min is at most 1048576, so the
                                    ' Integer conversion always fits.
                                    read = fileStream.Read(buf, 0, CType(Math.Min(1048576, Me.fragmentSize - totalFragment), Integer))
                                    repeat = False
                                Catch ex As Exception
                                    repeat = MessageBox.Show("Reading from file" + vbCrLf + _
                                                             fileName + vbCrLf + _
                                                             "failed." + vbCrLf + _
                                                             "Windows threw this exception:" + vbCrLf + _
                                                             ex.Message + vbCrLf + _
                                                             "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                                    ' After a failed read the stream position is uncertain, so the
                                    ' read is retried only once the position has been moved back
                                    ' to totalRead, the count of bytes already copied; repeatAbort
                                    ' stays False until that succeeds and otherwise blocks every
                                    ' following read and write loop.
                                    repeatAbort = False
                                    Dim repeat2 As Boolean = True
                                    While (repeat = True AndAlso repeat2 = True)
                                        Try
                                            fileStream.Position = totalRead
                                            repeatAbort = True
                                            repeat2 = False
                                        Catch ex2 As Exception
                                            repeat2 = MessageBox.Show("Resetting read position of file" + vbCrLf + _
                                                                      fileName + vbCrLf + _
                                                                      "failed." + vbCrLf + _
                                                                      "Windows threw this exception:" + vbCrLf + _
                                                                      ex2.Message + vbCrLf + _
                                                                      "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                                            ' Declining leaves the position unknown, so the run ends here.
                                            repeat = repeat2
                                        End Try
                                    End While
                                End Try
                            End While

                            ' read stays -1 when the read loop was skipped or abandoned, and then
                            ' nothing is written.
                            If (read >= 0) Then

                                'Write
                                Dim write As Boolean = False
                                ' The buffer still holds the data that was read, so a write retry
                                ' only needs the fragment's position restored, not a new read.
                                repeat = True
                                While (repeat = True AndAlso repeatAbort)
                                    Try
                                        fragmentStream.Write(buf, 0, read)
                                        write = True
                                        repeat = False
                                    Catch ex As Exception
                                        repeat = MessageBox.Show("Writing to file" + vbCrLf + _
                                                                 fragmentName + vbCrLf + _
                                                                 "failed." + vbCrLf + _
                                                                 "Windows threw this exception:" + vbCrLf + _
                                                                 ex.Message + vbCrLf + _
                                                                 "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                                        ' Rewinding to totalFragment, the bytes already confirmed
                                        ' in this fragment, makes the retried write overwrite the
                                        ' partly written chunk instead of appending after it.
                                        repeatAbort = False
                                        Dim repeat2 As Boolean = True
                                        While (repeat = True AndAlso repeat2 = True)
                                            Try
                                                fragmentStream.Position = totalFragment
                                                repeatAbort = True
                                                repeat2 = False
                                            Catch ex2 As Exception
                                                repeat2 = MessageBox.Show("Resetting write position of file" + vbCrLf + _
                                                                          fragmentName + vbCrLf + _
                                                                          "failed." + vbCrLf + _
                                                                          "Windows threw this exception:" + vbCrLf + _
                                                                          ex2.Message + vbCrLf + _
                                                                          "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                                                ' Declining leaves the position unknown, so the run ends here.
                                                repeat = repeat2
                                            End Try
                                        End While
                                    End Try
                                End While

                                ' Totals move only after a successful write, so both positions
                                ' used by the rewinds above always point just past confirmed data.
                                If (write) Then

                                    totalFragment += read
                                    totalRead += read

                                    ' Floating-point division gives the percentage of the whole
                                    ' source, for example 524288 of 1048576 bytes reports 50.
                                    BackgroundWorker1.ReportProgress(CType(totalRead * 100 / fileSize, Integer))

                                    ' Resets the flag that the successful write cleared, so the
                                    ' chunk loop continues.
                                    repeat = True

                                End If

                            End If

                        End While

                        ' Reached also on cancellation or a declined retry, so the last fragment
                        ' is closed with whatever was written and stays on disk.
                        fragmentStream.Close()

                        ' Counted only when the fragment was opened; the next outer pass builds
                        ' the following suffix.
                        fragmentCounter += 1

                    End If

                End While

                ' Closed once all fragments are done or the run was stopped.
                fileStream.Close()

            End If

        Else

            'Get name of first fragment
            Dim fileName As String = Me.OpenFileDialog_Merge.FileName.Substring(0, Me.OpenFileDialog_Merge.FileName.Length - 4)

            'Calculate full size
            Dim fileSize As Long = 0
            Dim fragmentCounter As Integer = 1
            ' fileName is the selected path minus ".001", so "data\clip.bin.001" becomes
            ' "data\clip.bin". This first pass adds up the sizes of every existing fragment from
            ' .001 to .999 so the copy pass can report progress against the total.
            While (repeat = True AndAlso fragmentCounter <= 999 AndAlso BackgroundWorker1.CancellationPending = False)

                Dim fragmentName As String = fileName + "." + CType(fragmentCounter, String).PadLeft(3, "0"c)

                ' A missing number is skipped rather than ending the search, so fragments after a
                ' gap are still counted.
                If (IO.File.Exists(fragmentName)) Then

                    ' This local shadows the class's fragmentSize field; the split value is not
                    ' touched by merging.
                    Dim fragmentSize As Long = -1
                    While (repeat)
                        Try
                            Dim fragmentInfo As New IO.FileInfo(fragmentName)
                            fragmentSize = fragmentInfo.Length
                            repeat = False
                        Catch ex As Exception
                            repeat = MessageBox.Show("Getting file size of" + vbCrLf + _
                                                     fragmentName + vbCrLf + _
                                                     "failed." + vbCrLf + _
                                                     "Windows threw this exception:" + vbCrLf + _
                                                     ex.Message + vbCrLf + _
                                                     "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                        End Try
                    End While

                    If (fragmentSize >= 0) Then

                        fileSize += fragmentSize

                        ' The size loop cleared repeat on success, so it is set again to let the
                        ' counting continue.
                        repeat = True

                    Else

                        'Abort on error (no success)
                        fileSize = -1

                    End If

                End If

                fragmentCounter += 1

            End While

            ' A total of 0, when every fragment is empty, still creates an empty target file.
            If (fileSize >= 0) Then

                'Create one target file
                Dim fileNameFolderLength As Integer = fileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1
                ' The target keeps the base name without the suffix and is placed in the chosen
                ' folder.
                Dim targetName As String = Me.FolderBrowserDialog1.SelectedPath + IO.Path.DirectorySeparatorChar + fileName.Substring(fileNameFolderLength)
                Dim targetStream As IO.FileStream = Nothing
                repeat = True
                While (repeat)
                    Try
                        ' CreateNew refuses an existing file, so the merge never overwrites a file
                        ' already present at the target path.
                        targetStream = New IO.FileStream(targetName, IO.FileMode.CreateNew, IO.FileAccess.Write, IO.FileShare.None, 1048576, IO.FileOptions.SequentialScan)
                        repeat = False
                    Catch ex As Exception
                        repeat = MessageBox.Show("Creating file" + vbCrLf + _
                                                 targetName + vbCrLf + _
                                                 "failed." + vbCrLf + _
                                                 "Windows threw this exception:" + vbCrLf + _
                                                 ex.Message + vbCrLf + _
                                                 "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                    End Try
                End While

                ' Nothing means creating the target was declined, so no fragment is opened.
                If (targetStream IsNot Nothing) Then

                    Dim totalWritten As Long = 0
                    Dim fragmentCounter2 As Integer = 1

                    'Copy each byte of all fragments into one file
                    repeat = True
                    ' The second pass appends fragments in number order, again skipping missing
                    ' numbers, so the target holds them joined from .001 upwards.
                    While (repeat = True AndAlso fragmentCounter2 <= 999 AndAlso BackgroundWorker1.CancellationPending = False)

                        Dim fragmentName2 As String = fileName + "." + CType(fragmentCounter2, String).PadLeft(3, "0"c)

                        If (IO.File.Exists(fragmentName2)) Then

                            'Open current fragment
                            Dim fragmentStream As IO.FileStream = Nothing
                            While (repeat)
                                Try
                                    fragmentStream = New IO.FileStream(fragmentName2, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, 1048576, IO.FileOptions.SequentialScan)
                                    repeat = False
                                Catch ex As Exception
                                    repeat = MessageBox.Show("Opening file" + vbCrLf + _
                                                             fragmentName2 + vbCrLf + _
                                                             "failed." + vbCrLf + _
                                                             "Windows threw this exception:" + vbCrLf + _
                                                             ex.Message + vbCrLf + _
                                                             "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                                End Try
                            End While

                            If (fragmentStream IsNot Nothing) Then

                                Dim totalFragment As Long = 0
                                ' The length is taken from the open stream, not from the first
                                ' pass, and controls how many bytes this fragment contributes.
                                Dim fragmentSize As Long = fragmentStream.Length

                                'Copy each byte of the fragment into the target file
                                repeat = True
                                ' Also shadows the field; this loop copies one fragment in chunks
                                ' until its length is reached.
                                While (repeat = True AndAlso totalFragment < fragmentSize AndAlso BackgroundWorker1.CancellationPending = False)

                                    Dim read As Integer = -1
                                    While (repeat = True AndAlso repeatAbort)
                                        Try
                                            ' Unlike the split, no cap is needed: a fragment is
                                            ' copied whole, so each read may fill the entire
                                            ' buffer.
                                            read = fragmentStream.Read(buf, 0, 1048576)
                                            repeat = False
                                        Catch ex As Exception
                                            repeat = MessageBox.Show("Reading from file" + vbCrLf + _
                                                                     fragmentName2 + vbCrLf + _
                                                                     "failed." + vbCrLf + _
                                                                     "Windows threw this exception:" + vbCrLf + _
                                                                     ex.Message + vbCrLf + _
                                                                     "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                                            ' Same recovery as the split read: the position
                                            ' returns to totalFragment, the bytes already taken
                                            ' from this fragment, before the read is retried.
                                            repeatAbort = False
                                            Dim repeat2 As Boolean = True
                                            While (repeat = True AndAlso repeat2 = True)
                                                Try
                                                    fragmentStream.Position = totalFragment
                                                    repeatAbort = True
                                                    repeat2 = False
                                                Catch ex2 As Exception
                                                    repeat2 = MessageBox.Show("Resetting read position of file" + vbCrLf + _
                                                                              fragmentName2 + vbCrLf + _
                                                                              "failed." + vbCrLf + _
                                                                              "Windows threw this exception:" + vbCrLf + _
                                                                              ex2.Message + vbCrLf + _
                                                                              "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                                                    ' Declining leaves the position unknown, so the run ends here.
                                                    repeat = repeat2
                                                End Try
                                            End While
                                        End Try
                                    End While

                                    ' read stays -1 when the read was abandoned, and then nothing
                                    ' is written.
                                    If (read >= 0) Then

                                        'Write current byte(s)
                                        Dim write As Boolean = False
                                        repeat = True
                                        While (repeat = True AndAlso repeatAbort)
                                            Try
                                                targetStream.Write(buf, 0, read)
                                                write = True
                                                repeat = False
                                            Catch ex As Exception
                                                repeat = MessageBox.Show("Writing to file" + vbCrLf + _
                                                                         targetName + vbCrLf + _
                                                                         "failed." + vbCrLf + _
                                                                         "Windows threw this exception:" + vbCrLf + _
                                                                         ex.Message + vbCrLf + _
                                                                         "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                                                repeatAbort = False
                                                Dim repeat2 As Boolean = True
                                                While (repeat = True AndAlso repeat2 = True)
                                                    Try
                                                        ' The target rewinds to totalWritten, the bytes
                                                        ' confirmed across all fragments so far, so the
                                                        ' retried write replaces the partial chunk.
                                                        targetStream.Position = totalWritten
                                                        repeatAbort = True
                                                        repeat2 = False
                                                    Catch ex2 As Exception
                                                        repeat2 = MessageBox.Show("Resetting write position of file" + vbCrLf + _
                                                                                  targetName + vbCrLf + _
                                                                                  "failed." + vbCrLf + _
                                                                                  "Windows threw this exception:" + vbCrLf + _
                                                                                  ex2.Message + vbCrLf + _
                                                                                  "Retry?", Me.Text + " - Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
                                                        ' Declining leaves the position unknown, so the run ends here.
                                                        repeat = repeat2
                                                    End Try
                                                End While
                                            End Try
                                        End While

                                        If (write = True) Then

                                            totalFragment += read
                                            totalWritten += read

                                            ' The percentage uses the total from the first pass,
                                            ' so it reaches 100 only when all counted fragments
                                            ' are copied.
                                            BackgroundWorker1.ReportProgress(CType(totalWritten * 100 / fileSize, Integer))

                                            repeat = True

                                        End If

                                    End If

                                End While

                                ' Each fragment is closed before the next number is tried, also
                                ' after cancellation or a declined retry.
                                fragmentStream.Close()

                            End If

                        End If

                        fragmentCounter2 += 1

                    End While

                    ' Closed after the last fragment or when the loop was stopped early; a partial
                    ' target stays on disk.
                    targetStream.Close()

                End If

            End If

        End If

        'Check if cancellation is requested and return this info
        e.Cancel = BackgroundWorker1.CancellationPending

    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged

        ' Runs on the UI thread, so the progress bar can be set directly from the worker's
        ' reported percentage.
        Me.ToolStripProgressBar1.Value = e.ProgressPercentage

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        'Set ready state
        If (e.Cancelled = True) Then
            ' Cancelled reflects the e.Cancel the worker set from CancellationPending, so Stop
            ' shows Aborted even if the last chunk had finished.
            Me.ToolStripStatusLabel1.Text = "Aborted. Ready."
        Else
            Me.ToolStripStatusLabel1.Text = "Finished. Ready."
        End If
        ' Resets the progress bar and the working flag before configureControls, which then
        ' unlocks the inputs and Start and disables Stop.
        Me.ToolStripProgressBar1.Value = 0
        Me.working = False
        configureControls()

    End Sub

End Class
