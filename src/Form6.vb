''' <summary>
''' Shows every tag from the database as a list row with a flag mark and its name, and lets the user
''' rename a tag, change its flag, add a tag, or move one up or down. makeList rebuilds the rows in
''' dbTagId order, so a row index is also an index into dbTagId. Selecting a row loads that tag into
''' actTagData. The edit and move buttons then work on actTagData. Order is stored in viewNum: edits
''' and adds set it to ten times the row position, and moves swap it between neighbours.
''' </summary>
Public Class Form6

    Dim actTagData As New tagData

    Private Sub Form6_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        makeList()

    End Sub

    Public Sub makeList()

        Dim lvis As New List(Of ListViewItem)        'ListViewItem保存用

        Dim i As Integer
        Dim tagd As New tagData

        ' Clear also removes the column headers, so they are added again on every rebuild.
        ListView1.Clear()

        'カラムヘッダの設定
        ListView1.Columns.Add("非", 50, HorizontalAlignment.Left)
        ListView1.Columns.Add("タグ名", 500, HorizontalAlignment.Left)

        dbGetTagsAll()

        For i = 0 To dbTagId.Count - 1

            tagd = dbGetTagData(dbTagId(i))

            ' The first column shows ○ when allOnly is set, and a full-width space when it is not.
            If tagd.allOnly Then
                lvis.Add(New ListViewItem("○", 0))
            Else
                lvis.Add(New ListViewItem("　", 0))
            End If

            lvis.Last.SubItems.Add(tagd.tagName)

        Next

        'ListViewItemのコレクションを追加
        ListView1.Items.AddRange(lvis.ToArray())

        'すべてのカラムの列幅を自動的に調整する
        ListView1.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Me.Close()

    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged

        Dim actIndex As Integer

        ' Deselecting also raises this event with no selection; the text box and checkbox then
        ' keep the last tag's values.
        If ListView1.SelectedItems.Count > 0 Then
            actIndex = ListView1.SelectedItems(0).Index
            actTagData = dbGetTagData(dbTagId(actIndex))
            TextBox1.Text = actTagData.tagName
            CheckBox1.Checked = actTagData.allOnly

            Button4.Enabled = True
            Button5.Enabled = True

            ' Move-up is disabled on the first row and move-down on the last, so the move handlers
            ' never index outside dbTagId.
            If actIndex = 0 Then
                Button4.Enabled = False
            End If

            If actIndex = ListView1.Items.Count - 1 Then
                Button5.Enabled = False
            End If

        End If

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        Dim actIndex As Integer

        If ListView1.SelectedItems.Count > 0 Then
            actTagData.tagName = TextBox1.Text
            actTagData.allOnly = CheckBox1.Checked
            actIndex = ListView1.SelectedItems(0).Index
            actIndex += 1
            ' The position is 1-based and times ten, so the third row (index 2) gets viewNum 30.
            actTagData.viewNum = actIndex * 10
            dbSetTagData(actTagData)
            makeList()
        End If

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim actIndex As Integer

        If TextBox1.Text <> "" Then
            actTagData.tagName = TextBox1.Text
            actTagData.allOnly = CheckBox1.Checked
            ' The new tag takes the slot after the last row; with 4 rows it gets viewNum 50.
            actIndex = (ListView1.Items.Count) + 1
            actTagData.viewNum = actIndex * 10
            dbAddTagData(actTagData)
            makeList()
        End If

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click

        Dim actIndex As Integer
        Dim wk As Integer
        Dim wk2 As Integer

        If ListView1.SelectedItems.Count > 0 Then
            ' wk holds the selected tag's viewNum, loaded when the row was selected, so it is
            ' swapped with the row above.
            wk = actTagData.viewNum
            actIndex = ListView1.SelectedItems(0).Index
            actIndex -= 1
            actTagData = dbGetTagData(dbTagId(actIndex))
            wk2 = actTagData.viewNum
            actTagData.viewNum = wk
            dbSetTagData(actTagData)
            actIndex += 1
            actTagData = dbGetTagData(dbTagId(actIndex))
            actTagData.viewNum = wk2
            dbSetTagData(actTagData)

            makeList()

            ' Selecting the row raises SelectedIndexChanged, which reloads actTagData and resets
            ' the move buttons for the new position.
            ListView1.Items(actIndex - 1).Selected = True
            ListView1.Items(actIndex - 1).EnsureVisible()
            ListView1.Items(actIndex - 1).Selected = True
            ListView1.Focus()
        End If

    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click

        Dim actIndex As Integer
        Dim wk As Integer
        Dim wk2 As Integer

        If ListView1.SelectedItems.Count > 0 Then
            ' This mirrors the move-up handler, swapping viewNum with the row below instead.
            wk = actTagData.viewNum
            actIndex = ListView1.SelectedItems(0).Index
            actIndex += 1
            actTagData = dbGetTagData(dbTagId(actIndex))
            wk2 = actTagData.viewNum
            actTagData.viewNum = wk
            dbSetTagData(actTagData)
            actIndex -= 1
            actTagData = dbGetTagData(dbTagId(actIndex))
            actTagData.viewNum = wk2
            dbSetTagData(actTagData)

            makeList()

            ListView1.Items(actIndex + 1).Selected = True
            ListView1.Items(actIndex + 1).EnsureVisible()
            ListView1.Items(actIndex + 1).Focused = True
            ListView1.Focus()

        End If

    End Sub

End Class
