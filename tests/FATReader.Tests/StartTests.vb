''' <summary>
''' Checks the main window as it is first shown, in simple mode with no drive open. Also checks that
''' Get Drives reports no FAT drive in the test environment and leaves Open disabled.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainWindowOpensInSimpleModeWithoutDrive()
        Dim f = NewMain()
        Run(Sub()
                Assert.Equal("FAT Reader", f.Text)
                Assert.True(f.mm_simplemode.Checked)
                Assert.False(f.mm_recurse.Visible)
                Assert.StartsWith("1. Click 'Get Drives'", f.label_info.Text)
                Assert.Equal("Not Stored", f.label_status_color.Text)
                Assert.False(f.button_open.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub GetDrivesFindsNoFatDriveHere()
        Dim f = NewMain()
        Dim shown = Messages(Sub() f.button_getdrives.PerformClick())
        Assert.Equal({"No Drives of type FAT found"}, shown)
        Run(Sub() Assert.False(f.button_open.Enabled))
    End Sub

End Class
