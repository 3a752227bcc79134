''' <summary>
''' Shows the history kept under the HISTORY section as numbered TYP, Phone, Time and Dur keys, one
''' grid row per index, and writes the grid back to those keys when the dialog closes. Load reads
''' indices upward from 0 until it finds a blank TYP. The close handler and Button1 delete keys by
''' the same end rule. Clicking a column 4 or column 5 cell copies that row's phone number into
''' Form1's text box and then calls one of Form1's click handlers. Button1 empties both the stored
''' keys and the grid.
''' </summary>
Public Class Dialog6


    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        ' Row index -1 is the header row, which has no phone number to pass on.
        If e.RowIndex = -1 Then Exit Sub

        If e.ColumnIndex = 4 Then
            ' Numbers shorter than 9 characters after trimming are ignored here, while the column
            ' 5 branch below has no such check.
            If Len(Trim(DataGridView1.Item(1, e.RowIndex).Value)) < 9 Then Exit Sub
            Form1.TextBoxPhoneNumber.Text = Trim(DataGridView1.Item(1, e.RowIndex).Value)
            Form1.Button14_Click(New Object, New EventArgs)

        End If
        If e.ColumnIndex = 5 Then
            Form1.TextBoxPhoneNumber.Text = Trim(DataGridView1.Item(1, e.RowIndex).Value)
            Me.Close()
            Form1.ButtonDial_Click(New Object, New EventArgs)


        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Dialog6_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim i As Integer
        i = 0
        Dim row As Integer
        Do
            ' Every stored key is removed before the grid is written back. Otherwise indices
            ' beyond the rows written back, such as those dropped by the 1000-row trim, would be
            ' read again by the next Load.
            If Trim(GetKeyStr("HISTORY", "TYP" & CStr(i))) = "" Then Exit Do
            DeleteKey("HISTORY", "TYP" & CStr(i))
            DeleteKey("HISTORY", "Phone" & CStr(i))
            DeleteKey("HISTORY", "Time" & CStr(i))
            DeleteKey("HISTORY", "Dur" & CStr(i))
            i = i + 1
        Loop While i <= 10000

        ' Only the newest 1000 rows are kept, renumbered from 0. With 1200 rows, skipped is 200, rows
        ' 200 to 1199 go to keys 0 to 999, and HistCount ends as 1000.
        If DataGridView1.Rows.Count > 1000 Then
            Dim skipped As Integer
            skipped = DataGridView1.Rows.Count - 1000
            For row = skipped To DataGridView1.Rows.Count - 1
                SetKeyString("HISTORY", "TYP" & CStr(row - skipped), DataGridView1.Item(0, row).Value)
                SetKeyString("HISTORY", "Phone" & CStr(row - skipped), DataGridView1.Item(1, row).Value)
                SetKeyString("HISTORY", "Time" & CStr(row - skipped), DataGridView1.Item(2, row).Value)
                SetKeyString("HISTORY", "Dur" & CStr(row - skipped), DataGridView1.Item(3, row).Value)
            Next row
            HistCount = row - skipped
        Else
            For row = 0 To DataGridView1.Rows.Count - 1
                SetKeyString("HISTORY", "TYP" & CStr(row), DataGridView1.Item(0, row).Value)
                SetKeyString("HISTORY", "Phone" & CStr(row), DataGridView1.Item(1, row).Value)
                SetKeyString("HISTORY", "Time" & CStr(row), DataGridView1.Item(2, row).Value)
                SetKeyString("HISTORY", "Dur" & CStr(row), DataGridView1.Item(3, row).Value)
            Next row
            HistCount = row
        End If
    End Sub

    Private Sub Dialog6_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        DataGridView1.Rows.Clear()
        i = 0
        Do
            ' A blank TYP marks the end of the list, and at most indices 0 to 10000 are read.
            ' Because the grid was cleared, row i is always the row just added.
            If Trim(GetKeyStr("HISTORY", "TYP" & CStr(i))) = "" Then Exit Do
            DataGridView1.Rows.Add()
            DataGridView1.Item(0, i).Value = GetKeyStr("HISTORY", "TYP" & CStr(i))
            DataGridView1.Item(1, i).Value = GetKeyStr("HISTORY", "Phone" & CStr(i))
            DataGridView1.Item(2, i).Value = GetKeyStr("HISTORY", "Time" & CStr(i))
            DataGridView1.Item(3, i).Value = GetKeyStr("HISTORY", "Dur" & CStr(i))

            ' These are fixed cell texts for columns 4 and 5, which CellContentClick reacts to.
            DataGridView1.Item(4, i).Value = "SMS"
            DataGridView1.Item(5, i).Value = "Вызов"

            i = i + 1
        Loop While i <= 10000

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i As Integer
        i = 0
        Do
            If Trim(GetKeyStr("HISTORY", "TYP" & CStr(i))) = "" Then Exit Do
            DeleteKey("HISTORY", "TYP" & CStr(i))
            DeleteKey("HISTORY", "Phone" & CStr(i))
            DeleteKey("HISTORY", "Time" & CStr(i))
            DeleteKey("HISTORY", "Dur" & CStr(i))
            i = i + 1
        Loop While i <= 10000

        DataGridView1.Rows.Clear()
        ' HistCount is reset to match the now empty store and grid.
        HistCount = 0
    End Sub
End Class
