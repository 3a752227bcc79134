''' <summary>
''' Edits a phone book stored as numbered Name and Phone key pairs in the PHONEBOOK section, shown
''' in a four-column grid whose last two columns hold SMS and call buttons. Load reads pairs from
''' index 0 upward and stops at the first index where both values are blank, so stored pairs must
''' run without gaps. Closing the form saves: the stored pairs are deleted under the same stop rule,
''' then rewritten from the grid. The button columns copy a row's phone into
''' Form1.TextBoxPhoneNumber and then call a Form1 handler.
''' </summary>
Public Class Dialog5

#Region "Form Procedures"

    ''' <summary>
    ''' Runs on every close, whichever control closed the form, so grid edits are saved whenever the
    ''' form closes.
    ''' </summary>
    Private Sub Dialog5_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        Dim Row, I As Integer
        Dim App As String
        Dim Key As String
        Dim NameBlank As Boolean

        ' Deletes pairs up to the first fully blank index, at most 1001 of them; with pairs 0 to 2
        ' stored, keys 0, 1 and 2 go and the loop exits at 3.
        For I = 0 To 1000
            App = ("PHONEBOOK")
            Key = ("Name" & I)
            NameBlank = (Trim(GetKeyStr(App, Key)) = "")
            App = ("PHONEBOOK")
            Key = ("Phone" & I)
            If (NameBlank And Trim(GetKeyStr(App, Key)) = "") Then
                Exit For
            End If
            App = ("PHONEBOOK")
            Key = ("Name" & I)
            DeleteKey(App, Key)
            App = ("PHONEBOOK")
            Key = ("Phone" & I)
            DeleteKey(App, Key)
        Next I

        ' Keys are renumbered from 0 in grid order, so a deleted row leaves no gap. A row whose name
        ' and phone are both blank is left out, as load would stop at it.
        I = 0
        For Row = 0 To DataGridView1.Rows.Count - 1
            ' Appending an empty string turns a Nothing cell, such as on the new-record line, into
            ' text that Trim can take.
            If Trim(DataGridView1.Item(0, Row).Value & "") = "" And Trim(DataGridView1.Item(1, Row).Value & "") = "" Then Continue For
            App = ("PHONEBOOK")
            Key = ("Name" & I)
            SetKeyString(App, Key, DataGridView1.Item(0, Row).Value)
            App = ("PHONEBOOK")
            Key = ("Phone" & I)
            SetKeyString(App, Key, DataGridView1.Item(1, Row).Value)
            I += 1
        Next Row

    End Sub

    Private Sub Dialog5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim I As Integer
        Dim App As String
        Dim Key As String


        DataGridView1.Rows.Clear()

        For I = 0 To 1000
            App = ("PHONEBOOK")
            Key = ("Name" & I)
            Dim NameBlank As Boolean
            NameBlank = (Trim(GetKeyStr(App, Key)) = "")
            App = ("PHONEBOOK")
            Key = ("Phone" & I)
            If (NameBlank And Trim(GetKeyStr(App, Key)) = "") Then
                Exit For
            End If
            DataGridView1.Rows().Add()
            DataGridView1.Item(0, I).Value = GetKeyStr(("PHONEBOOK"), ("Name" & I))
            DataGridView1.Item(1, I).Value = GetKeyStr(("PHONEBOOK"), ("Phone" & I))
            ' The button captions are set only for display and are never saved.
            DataGridView1.Item(2, I).Value = "SMS"
            DataGridView1.Item(3, I).Value = "Вызов"
        Next I

    End Sub

#End Region

#Region "Form Object Procedures"

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Close()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim SelIndex As Integer
        ' Takes the phone from the current row before the grid is saved.
        SelIndex = DataGridView1.CurrentRow.Index
        Form1.TextBoxPhoneNumber.Text = DataGridView1.Item(1, SelIndex).Value

        Dim I As Integer
        Dim App As String
        Dim Key As String
        Dim NameBlank As Boolean

        For I = 0 To 1000
            App = ("PHONEBOOK")
            Key = ("Name" & I)
            NameBlank = (Trim(GetKeyStr(App, Key)) = "")
            App = ("PHONEBOOK")
            Key = ("Phone" & I)
            If (NameBlank And Trim(GetKeyStr(App, Key)) = "") Then
                Exit For
            End If
            App = ("PHONEBOOK")
            Key = ("Name" & I)
            DeleteKey(App, Key)
            App = ("PHONEBOOK")
            Key = ("Phone" & I)
            DeleteKey(App, Key)
        Next I

        I = 0
        ' SelIndex is reused as the row counter, so the selected index is no longer held after
        ' this point.
        For SelIndex = 0 To DataGridView1.Rows.Count - 1
            If Trim(DataGridView1.Item(0, SelIndex).Value & "") = "" And Trim(DataGridView1.Item(1, SelIndex).Value & "") = "" Then Continue For
            App = ("PHONEBOOK")
            Key = ("Name" & I)
            SetKeyString(App, Key, DataGridView1.Item(0, SelIndex).Value)
            App = ("PHONEBOOK")
            Key = ("Phone" & I)
            SetKeyString(App, Key, DataGridView1.Item(1, SelIndex).Value)
            I += 1
        Next SelIndex

        ' Closing raises FormClosed, which deletes and rewrites the same pairs again from the
        ' grid.
        Me.Close()

    End Sub

    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

        ' A RowIndex of -1 is a click on the column header.
        If e.RowIndex = -1 Then Exit Sub

        If e.ColumnIndex = 2 Then
            ' The SMS button acts only when the trimmed phone has at least 9 characters; a phone
            ' of 8 characters, or an empty cell read by CStr as an empty string, does nothing.
            If (Len(Trim(CStr(DataGridView1.Item(1, e.RowIndex).Value()))) < 9) Then
                Exit Sub
            Else
                Form1.TextBoxPhoneNumber.Text = Trim(CStr(DataGridView1.Item(1, e.RowIndex).Value))
                Form1.Button14_Click(New Object, New EventArgs)
            End If
        End If

        If e.ColumnIndex = 3 Then
            Form1.TextBoxPhoneNumber.Text = Trim(CStr(DataGridView1.Item(1, e.RowIndex).Value))
            ' The form closes, and so saves, before Form1's dial handler runs.
            Me.Close()
            Form1.ButtonDial_Click(New Object, New EventArgs)
        End If

    End Sub

    Private Sub DataGridView1_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged
        If e.RowIndex = -1 Or e.ColumnIndex > 1 Then Exit Sub

        ' Restores the button captions after an edit of the name or phone, such as on a row made
        ' from the new-record line. The captions' own changes return above, or each set would
        ' raise this again while the new row's other cells still read back as Nothing.
        DataGridView1.Item(2, e.RowIndex).Value = "SMS"
        DataGridView1.Item(3, e.RowIndex).Value = "Вызов"

    End Sub

#End Region

End Class
