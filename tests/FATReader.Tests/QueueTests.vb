''' <summary>
''' Takes the root folder through the queue's life: it is queued, reordered by a drag so it differs
''' from what is stored, updated, left for another folder and revisited, then removed. Each step
''' checks the status label and which of the add, write and remove buttons can be used.
''' </summary>
Public Class QueueTests

    <Fact>
    Public Sub AddChangeUpdateAndRemoveFromQueue()
        Dim img = MakeImage(16)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub()
                Assert.Equal("Not Stored", f.label_status_color.Text)
                f.button_addtoqueue.PerformClick()
                Assert.Equal("Stored / Up-To-Date", f.label_status_color.Text)
                Assert.False(f.button_addtoqueue.Enabled)
                Assert.True(f.button_writetodrive.Enabled)
            End Sub)

        Drag(f, 2, 1)
        ' The row order right after the drag. Coming back to the root must show this order again,
        ' taken from the queue.
        Dim moved = Rows(f)
        Run(Sub()
                Assert.Equal("Stored / Changed", f.label_status_color.Text)
                Assert.Equal("Update Queue", f.button_addtoqueue.Text)
                f.button_addtoqueue.PerformClick()
                Assert.Equal("Stored / Up-To-Date", f.label_status_color.Text)
            End Sub)

        ' another folder is not stored; back in root the queued order shows
        DoubleClick(f, RowOf(f, "Docs"))
        Run(Sub() Assert.Equal("Not Stored", f.label_status_color.Text))
        DoubleClick(f, RowOf(f, ".."))
        Run(Sub() Assert.Equal("Stored / Up-To-Date", f.label_status_color.Text))
        Assert.Equal(moved, Rows(f))

        Run(Sub()
                f.button_removefromqueue.PerformClick()
                Assert.Equal("Not Stored", f.label_status_color.Text)
                Assert.Equal(0, f.todo_list.Count)
                Assert.False(f.button_writetodrive.Enabled)
            End Sub)
    End Sub

End Class
