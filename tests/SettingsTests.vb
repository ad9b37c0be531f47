Imports Xunit

Public Class SettingsTests
    Inherits FormTest

    ''' <summary>
    ''' Relative to the working folder; line one holds the fragment size, line two the unit's index,
    ''' where 3 shows as GB.
    ''' </summary>
    Private Const SettingsFile As String = "CALTADEX SAM.ini"

    <Fact>
    Public Sub SizeAndUnitAreRestoredAtStartAndSavedOnClose()
        IO.File.WriteAllLines(SettingsFile, {"7", "3"})
        OpenWindow()
        Assert.Equal(7D, Window.NumericUpDown_FragmentSize.Value)
        Assert.Equal("GB", Window.ComboBox_FragmentSizeUnit.Text)
        ' Deleted before closing, so the file read next can only come from the save on close.
        IO.File.Delete(SettingsFile)
        Window.Close()
        Assert.Equal({"7", "3"}, IO.File.ReadAllLines(SettingsFile))

        IO.File.Delete(SettingsFile)
        ' With no file, size 1 and unit index 0 are used and saved.
        OpenWindow()
        Window.Close()
        Assert.Equal({"1", "0"}, IO.File.ReadAllLines(SettingsFile))
    End Sub

    <Fact>
    Public Sub UnitCapsTheSize()
        IO.File.WriteAllLines(SettingsFile, {"100", "6"})
        OpenWindow()
        Assert.Equal(7D, Window.NumericUpDown_FragmentSize.Value)

        Window.ComboBox_FragmentSizeUnit.SelectedIndex = 2
        ' Each cap matches Long.MaxValue bytes counted in the unit, rounded down: 2^63−1 over
        ' 1024^6 gives 7, over 1024^2 gives 8796093022207.
        Assert.Equal(8796093022207D, Window.NumericUpDown_FragmentSize.Maximum)
    End Sub

    <Fact>
    Public Sub MergeModeDisablesTheFragmentSize()
        OpenWindow()
        Window.RadioButton_Merge.Checked = True
        Assert.False(Window.Label_FragmentSize.Enabled)
        Assert.False(Window.NumericUpDown_FragmentSize.Enabled)
        Assert.False(Window.ComboBox_FragmentSizeUnit.Enabled)

        Window.RadioButton_Split.Checked = True
        Assert.True(Window.Label_FragmentSize.Enabled)
        Assert.True(Window.NumericUpDown_FragmentSize.Enabled)
        Assert.True(Window.ComboBox_FragmentSizeUnit.Enabled)
    End Sub

    <Fact>
    Public Sub BrokenFilePromptsThenOpensAndCloseSavesValidValues()
        IO.File.WriteAllLines(SettingsFile, {"seven", "3"})
        ' The second No would decline a failed save on close.
        Answer("No", "No")
        OpenWindow()
        ' "seven" is not a number, so the only prompt at start is the error box, and the form
        ' still opens.
        Assert.Equal({Window.Text + " - Error"}, Captions)
        Assert.True(Window.Visible)

        Window.Close()
        Assert.Single(Captions)
        ' Close saves the defaults in place of the broken values without a further prompt.
        Assert.Equal({"1", "0"}, IO.File.ReadAllLines(SettingsFile))
    End Sub

End Class
