Imports Xunit

Public Class StartTests
    Inherits FormTest

    <Fact>
    Public Sub WindowOpensWithIconSplitModeAndUnitB()
        ' No settings file exists in the new working folder, so the defaults show: split mode and
        ' unit B.
        OpenWindow()

        Assert.True(Window.Visible)
        Assert.Equal(16, Window.Icon.Width)
        Assert.True(Window.RadioButton_Split.Checked)
        Assert.Equal("B", Window.ComboBox_FragmentSizeUnit.Text)
    End Sub

End Class
