Imports Xunit

Public Class SplitMergeTests
    Inherits FormTest

    Private ReadOnly source As String = IO.Path.Combine(Folder, "in.bin")

    Private Function WriteSource(length As Integer) As Byte()
        Dim bytes(length - 1) As Byte
        ' Seeding with the length gives the same bytes for the same length on every run.
        Dim random As New Random(length)
        random.NextBytes(bytes)
        IO.File.WriteAllBytes(source, bytes)
        Return bytes
    End Function

    ''' <summary>Clicks Start and answers the file dialog and the folder dialog with what is preset.</summary>
    Private Sub StartWithFile(fileName As String, ParamArray moreAnswers() As String)
        If Window.RadioButton_Split.Checked Then
            Window.OpenFileDialog_Split.FileName = fileName
        Else
            Window.OpenFileDialog_Merge.FileName = fileName
        End If
        ' Queued before the click, since the modal dialogs it opens are answered by the timer
        ' while they run; "Open" takes the file dialog.
        Answer("Open")
        Answer(moreAnswers)
        Window.Button_Start.PerformClick()
    End Sub

    <Fact>
    Public Sub SplitWritesNumberedFragmentsThatJoinToTheSource()
        Dim bytes = WriteSource(2500)
        OpenWindow()
        Window.ComboBox_FragmentSizeUnit.SelectedIndex = 1

        StartWithFile(source, "OK")
        WaitUntilReady()

        Assert.Equal("Finished. Ready.", Window.ToolStripStatusLabel1.Text)
        Dim fragments = {source + ".001", source + ".002", source + ".003"}
        ' 2500 bytes in 1 KB fragments: 1024 + 1024 + 452, the last holding the remainder, with
        ' three-digit numbering from .001.
        Assert.Equal({1024L, 1024L, 452L}, fragments.Select(Function(name) New IO.FileInfo(name).Length))
        Assert.Equal(bytes, fragments.SelectMany(AddressOf IO.File.ReadAllBytes))
        Assert.False(IO.File.Exists(source + ".004"))
    End Sub

    <Fact>
    Public Sub MergeJoinsTheFragmentsInOrderSkippingGaps()
        Dim bytes = WriteSource(3000)
        IO.File.Move(source, IO.Path.Combine(Folder, "original"))
        IO.File.WriteAllBytes(source + ".001", bytes.Take(1000).ToArray())
        IO.File.WriteAllBytes(source + ".002", bytes.Skip(1000).Take(1500).ToArray())
        ' .003 is absent; the merge must still append .004, giving 1000 + 1500 + 500 = 3000 bytes.
        IO.File.WriteAllBytes(source + ".004", bytes.Skip(2500).ToArray())
        OpenWindow()
        Window.RadioButton_Merge.Checked = True

        StartWithFile(source + ".001", "OK")
        WaitUntilReady()

        Assert.Equal("Finished. Ready.", Window.ToolStripStatusLabel1.Text)
        Assert.Equal(bytes, IO.File.ReadAllBytes(source))
    End Sub

    <Fact>
    Public Sub StopEndsASplitEarly()
        Using stream = IO.File.Create(source)
            ' A 1 GB file made by setting its length, so 2 MB fragments would make 512 of them.
            stream.SetLength(1024L * 1024 * 1024)
        End Using
        OpenWindow()
        Window.NumericUpDown_FragmentSize.Value = 2
        Window.ComboBox_FragmentSizeUnit.SelectedIndex = 2

        StartWithFile(source, "OK")
        ' Stopping only once .001 exists makes sure the worker has begun writing.
        PumpUntil(Function() IO.File.Exists(source + ".001"))
        Window.Button_Stop.PerformClick()
        WaitUntilReady()

        Assert.Equal("Aborted. Ready.", Window.ToolStripStatusLabel1.Text)
        ' The pattern leaves out in.bin itself; at least one fragment and fewer than the full 512
        ' must exist.
        Assert.InRange(IO.Directory.GetFiles(Folder, "in.bin.*").Length, 1, 511)
    End Sub

    <Fact>
    Public Sub ExistingFragmentIsNotOverwrittenWhenTheRetryIsDeclined()
        WriteSource(2500)
        IO.File.WriteAllText(source + ".002", "old")
        OpenWindow()
        Window.ComboBox_FragmentSizeUnit.SelectedIndex = 1

        ' "No" declines the retry offered when .002 already exists.
        StartWithFile(source, "OK", "No")
        WaitUntilReady()

        Assert.Equal(Window.Text + " - Error", Captions.Last())
        Assert.Equal("Finished. Ready.", Window.ToolStripStatusLabel1.Text)
        Assert.Equal(1024L, New IO.FileInfo(source + ".001").Length)
        ' .001 is written, .002 keeps its text and no .003 follows, yet the status reads Finished.
        Assert.Equal("old", IO.File.ReadAllText(source + ".002"))
        Assert.False(IO.File.Exists(source + ".003"))
    End Sub

    <Fact>
    Public Sub DecliningToResetThePositionAfterAFailedWriteEndsTheSplit()
        ' A 3 MB disk that the source fills but for half a megabyte, so the fragment's first
        ' megabyte fails to reach it, and so does the flush before each position reset.
        Dim disk = IO.Path.Combine(Folder, "disk")
        IO.Directory.CreateDirectory(disk)
        ' Uses the Linux mount command to put a 3 MB tmpfs at the folder.
        Diagnostics.Process.Start("mount", "-t tmpfs -o size=3m tmpfs " + disk).WaitForExit()
        Try
            Dim fileName = IO.Path.Combine(disk, "in.bin")
            ' 2621440 bytes, leaving about half a megabyte free for a 2 MB fragment.
            IO.File.WriteAllBytes(fileName, New Byte(5 * 1024 * 1024 \ 2 - 1) {})
            OpenWindow()
            Window.NumericUpDown_FragmentSize.Value = 2
            Window.ComboBox_FragmentSizeUnit.SelectedIndex = 2

            ' Retry the failed write, then decline to retry the failed position reset.
            StartWithFile(fileName, "OK", "Yes", "No")
            WaitUntilReady()

            ' The file dialog, the folder dialog, the failed write answered Yes, and the failed
            ' position reset answered No.
            Assert.Equal(4, Captions.Count)
            Assert.EndsWith("Ready.", Window.ToolStripStatusLabel1.Text)
        Finally
            ' Lazy unmount in Finally, so the folder can be deleted by Dispose even when the test
            ' fails.
            Diagnostics.Process.Start("umount", "-l " + disk).WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub StartRefusesAMergeFileNotEndingIn001AndASplitOf999PlusFragments()
        WriteSource(1000)
        OpenWindow()
        Dim refused = {"Open", Window.Text + " - Error"}

        Window.RadioButton_Merge.Checked = True
        ' in.bin lacks the .001 ending, so after the file dialog only the error box opens, closed
        ' with OK.
        StartWithFile(source, "OK")
        Assert.Equal(refused, Captions)

        ' 1000 bytes in fragments of 1 B would need 1000 fragments.
        Window.RadioButton_Split.Checked = True
        Captions.Clear()
        StartWithFile(source, "OK")
        Assert.Equal(refused, Captions)
        Assert.Equal("Ready.", Window.ToolStripStatusLabel1.Text)
        ' Only in.bin remains, so neither refused start wrote anything.
        Assert.Single(IO.Directory.GetFiles(Folder))
    End Sub

End Class
