Imports System.Data.SQLite

Public Class StartTests

    <Fact>
    Public Sub FirstStartCreatesDatabaseLaterStartOpensIt()

        Dim title As String = ""
        Dim dialog As Form6 = Nothing
        Dim asDialog As Boolean = False
        ' Form1's Button1 opens Form6 with ShowDialog, which blocks, so a second timer polls every
        ' 50 ms for the dialog, records whether it is modal and owned by Form1, and clicks its
        ' Button1 so that PerformClick on Form1 can return.
        StartProgram(True,
            Sub(f)
                title = f.Text
                Dim tm As New Timer With {.Interval = 50}
                AddHandler tm.Tick,
                    Sub()
                        dialog = Application.OpenForms.OfType(Of Form6)().FirstOrDefault()
                        If dialog IsNot Nothing Then
                            tm.Stop()
                            asDialog = dialog.Modal AndAlso dialog.Owner Is f
                            dialog.Button1.PerformClick()
                        End If
                    End Sub
                tm.Start()
                f.Button1.PerformClick()
                ' Stops the polling timer even if no Form6 was ever found.
                tm.Stop()
            End Sub)

        ' A first start shows exactly one message box, puts the database file in the startup
        ' folder, stores the program version under the key "version" and shows the version in the
        ' title.
        Assert.Equal({"データベースを作成しました"}, Messages)
        Assert.Equal(IO.Path.Combine(Application.StartupPath, "ThinBookShelf.db"), dbFn)
        Assert.Equal(GetVersionStr(), dbGetKeyValue("version"))
        Assert.EndsWith(" Ver " & GetVersionStr(), title)
        Assert.True(asDialog)
        ' Form6's Button1 leaves the dialog no longer visible.
        Assert.False(dialog.Visible)
        Using conn As New SQLiteConnection("Data Source=" & dbFn)
            conn.Open()
            Using comm = conn.CreateCommand()
                ' All seven tables must exist after the first start.
                comm.CommandText = "select count(*) from sqlite_master where type='table' and name in ('main','events','attendEvents','circles','books','tags','attendTags')"
                Assert.Equal(7L, comm.ExecuteScalar())
            End Using
        End Using

        ' Starting again with the existing file shows no message box and keeps the stored version.
        StartProgram(False)
        Assert.Empty(Messages)
        Assert.Equal(GetVersionStr(), dbGetKeyValue("version"))

    End Sub

End Class
