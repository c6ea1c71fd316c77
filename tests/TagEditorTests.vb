''' <summary>
''' Tests drive the tag editor through its controls on a new database, opening it non-modally so
''' that clicks run straight away. A tag is added by typing its name in TextBox1, setting CheckBox1
''' for all-only and clicking Button2, and an empty name adds nothing. Rows reads each list row as
''' its first column, a circle mark for all-only or a full-width space otherwise, followed by the
''' name. Selecting a row loads its name and flag into the inputs, and Button3 replaces that row
''' with them. Button4 moves the selected row up and is disabled on the top row, Button5 moves it
''' down and is disabled on the last row, and the selection follows the moved row.
''' </summary>
Public Class TagEditorTests

    Private Function OpenEditor(ParamArray tags() As String) As Form6

        StartProgram()
        Dim f As New Form6
        f.Show()
        For Each t In tags
            AddTag(f, t, False)
        Next
        Return f

    End Function

    Private Sub AddTag(f As Form6, name As String, allOnly As Boolean)

        f.TextBox1.Text = name
        f.CheckBox1.Checked = allOnly
        f.Button2.PerformClick()

    End Sub

    Private Function Rows(f As Form6) As String()

        Return f.ListView1.Items.Cast(Of ListViewItem)().Select(Function(r) r.Text & r.SubItems(1).Text).ToArray()

    End Function

    <Fact>
    Public Sub AddListsTagsInOrderAndSkipsEmptyName()

        Dim f = OpenEditor()
        AddTag(f, "", True)
        Assert.Empty(f.ListView1.Items)
        AddTag(f, "A", False)
        AddTag(f, "B", True)
        Assert.Equal({"　A", "○B"}, Rows(f))
        f.Close()

    End Sub

    <Fact>
    Public Sub SelectingRowLoadsItAndReplaceSavesIt()

        Dim f = OpenEditor("A", "B")
        f.ListView1.Items(1).Selected = True
        Assert.Equal("B", f.TextBox1.Text)
        Assert.True(f.Button4.Enabled)
        Assert.False(f.Button5.Enabled)
        f.ListView1.Items(0).Selected = True
        Assert.Equal("A", f.TextBox1.Text)
        Assert.False(f.Button4.Enabled)
        Assert.True(f.Button5.Enabled)

        f.TextBox1.Text = "C"
        f.CheckBox1.Checked = True
        f.Button3.PerformClick()
        Assert.Equal({"○C", "　B"}, Rows(f))
        f.ListView1.Items(0).Selected = True
        Assert.True(f.CheckBox1.Checked)
        f.Close()

    End Sub

    <Fact>
    Public Sub UpAndDownSwapWithNeighbourAndKeepSelection()

        Dim f = OpenEditor("A", "B", "C")
        f.ListView1.Items(2).Selected = True
        f.Button4.PerformClick()
        Assert.Equal({"　A", "　C", "　B"}, Rows(f))
        Assert.Equal(1, f.ListView1.SelectedItems(0).Index)
        f.Button4.PerformClick()
        Assert.Equal({"　C", "　A", "　B"}, Rows(f))
        f.Button5.PerformClick()
        Assert.Equal({"　A", "　C", "　B"}, Rows(f))
        Assert.Equal(1, f.ListView1.SelectedItems(0).Index)
        f.Close()

    End Sub

End Class
