''' <summary>
''' Checks the option boxes for deleted entries and LFN on a FAT12 image in professional mode. Which
''' boxes are enabled depends on what the current folder holds. Deleted-remove and deleted-to-end
''' exclude each other. Turning on real LFN removal warns only until the warning has been accepted
''' once.
''' </summary>
Public Class OptionTests

    <Fact>
    Public Sub OptionsAreEnabledOnlyWhereTheFolderHasSuchEntries()
        Dim img = MakeImage(12)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub() f.mm_professionalmode.PerformClick())
        Run(Sub()
                ' The root holds the deleted delme.txt among live entries, so both deleted options
                ' start enabled, with to-end checked.
                Assert.True(f.cbox_deleted_remove.Enabled And f.cbox_deleted_toend.Enabled And f.cbox_deleted_toend.Checked)
                Assert.True(f.cbox_lfn_remove_short.Enabled And f.cbox_lfn_remove_long.Enabled)
            End Sub)
        Click(f.cbox_deleted_remove)
        Run(Sub() Assert.True(f.cbox_deleted_remove.Checked And Not f.cbox_deleted_toend.Checked))
        Click(f.cbox_deleted_toend)
        Run(Sub() Assert.True(f.cbox_deleted_toend.Checked And Not f.cbox_deleted_remove.Checked))

        ' Remove Real LFN warns once: Cancel leaves it off, OK turns it on, then no more warning
        Dim shown = Dialogs(Sub() Click(f.cbox_lfn_remove_long), Function(d, text) DialogResult.Cancel)
        Assert.Single(shown)
        Assert.StartsWith("DANGER", shown(0))
        Run(Sub() Assert.False(f.cbox_lfn_remove_long.Checked))
        Dialogs(Sub() Click(f.cbox_lfn_remove_long), Function(d, text) DialogResult.OK)
        Run(Sub() Assert.True(f.cbox_lfn_remove_long.Checked))
        Click(f.cbox_lfn_remove_long)
        Assert.Empty(Messages(Sub() Click(f.cbox_lfn_remove_long)))
        Run(Sub() Assert.True(f.cbox_lfn_remove_long.Checked))

        DoubleClick(f, RowOf(f, "Zeta"))
        Run(Sub()
                ' Zeta holds only its dot entries, so no deleted entry is found and every option
                ' is disabled.
                Assert.Equal("Found: 0", f.label_del_count.Text)
                Assert.False(f.cbox_deleted_remove.Enabled Or f.cbox_deleted_toend.Enabled Or f.cbox_lfn_remove_short.Enabled Or f.cbox_lfn_remove_long.Enabled)
            End Sub)
        DoubleClick(f, RowOf(f, ".."))
        DoubleClick(f, RowOf(f, "Long Folder Name"))
        Run(Sub()
                ' In Long Folder Name the one deleted entry already lies after all live ones.
                ' Moving it to the end has nothing to do, so only removal stays enabled.
                Assert.Equal("Found: 1 / not mixed", f.label_del_count.Text)
                Assert.True(f.cbox_deleted_remove.Enabled And Not f.cbox_deleted_toend.Enabled)
            End Sub)
    End Sub

End Class
