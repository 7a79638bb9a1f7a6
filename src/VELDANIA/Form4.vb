' Lets a user build move combos for one numbered round and save them into a text file whose path
' comes from Form3.Tag. Each of the 18 check boxes works like a push button: checking one plays a
' sound, adds the decoded move to ListBox1 and unchecks the box again. Button5 re-encodes the
' whole list into my_moves(0), turning separator lines into "#". Button1 then writes that encoding
' between start and end marker lines keyed by the round number, either appending it or replacing
' the round's section when Me.Tag is "MOD". Button6 deletes a round's section, Button7 rebuilds
' the list from my_moves, and the in_move field links these steps because Button1 writes nothing
' while it is zero.
Namespace VELDANIA
Public Class Form4
    ''' <summary>
    ''' Number of encodings Button5 has stored in my_moves since they were last cleared; a
    ''' successful Button5 run leaves it at 1, and both a double-click removal and a finished save
    ''' reset it to 0.
    ''' </summary>
    Private in_move As Integer = 0

    ''' <summary>
    ''' Validates the round number and asks for confirmation, then flattens my_moves into one
    ''' encoded string and writes it as a three-line section: "WDSR"+round+"S", the encoding, and
    ''' "WDER"+round+"E". The round text is trimmed, so an entry of " 7 " gives the markers "WDSR7S"
    ''' and "WDER7E". Where the section goes depends on Me.Tag.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim i As Integer
        Dim the_key As String
        Dim n_file As Integer
        Dim n_file1 As Integer
        Dim sSource As String
        Dim sSource1 As String
        Dim sLine As String
        Dim sTemp As String
        Dim n_ck As Integer
        Dim b_found As Boolean

        sSource1 = ""
        n_file = 0
        sSource = ""
        sLine = ""
        sTemp = ""
        n_file1 = 0
        the_key = ""
        n_ck = 0
        i = 0
        b_found = False


        '// Validations ...

        If IsDBNull(TextBox1.Text) = True Or TextBox1.Text = "" Then
            MsgBox("Round Number can not be blank !!")
            Exit Sub
        End If

        ' IsNumeric accepts any text that converts to a number, so a signed or decimal value
        ' passes too and is copied into the markers as typed, apart from trimming.
        If Not IsNumeric(TextBox1.Text) Then
            MsgBox("Round Number must be numeric!!")
            Exit Sub
        End If

        ' The confirmation is asked before in_move is checked, so a user can confirm and still
        ' have nothing written.
        n_ck = MsgBox("Save Round " & TextBox1.Text.Trim & " ?", MsgBoxStyle.OkCancel)

        If n_ck <> MsgBoxResult.Ok Then
            Exit Sub
        End If

        ' in_move is zero when Button5 has stored nothing since the last save, or when a
        ' double-click removed the last list item and Button5 returned early; the form then closes
        ' without touching the file.
        If in_move = 0 Then
            Me.Close()
            Exit Sub
        End If


        '// move things in MY_MOVES to sSource ...

        sSource = ""

        ' Entries are joined up to the first empty slot, and each one gets a trailing "#" unless
        ' it already contains one. For example, "@1@2" becomes "@1@2#", while "@1#@2" is copied
        ' unchanged.
        For i = 0 To UBound(my_moves)
            If IsDBNull(my_moves(i)) = True Or my_moves(i) = "" Then
                Exit For
            End If
            If InStr(my_moves(i), "#") > 0 Then
                sSource = sSource + my_moves(i)
            Else
                sSource = sSource + my_moves(i) + "#"
            End If
        Next

        ' erase MY_MOVES
        For i = 0 To UBound(my_moves)
            ' Emptying the shared array here means a second save in the same session has nothing
            ' to write until Button5 fills it again.
            my_moves(i) = ""
        Next


        ' the_key is the start-marker line that the "MOD" rewrite loop searches for.
        the_key = "WDSR" & Trim(TextBox1.Text) & "S"

        ' Form3.Tag supplies the path of the data file that both the append branch and the rewrite
        ' branch use.
        If Not IsDBNull(Form3.Tag) And Form3.Tag <> "" Then
            sSource1 = Form3.Tag
        End If


        '// Determining what moves are checked.....


        If CheckBox1.Checked = True Then
            ' Codes of boxes that are still checked are appended after the flattened list. Each
            ' CheckedChanged handler unchecks its box before returning, so a box ticked by
            ' clicking is already clear by this point.
            sSource = sSource + "@1"
        End If

        If CheckBox2.Checked = True Then
            sSource = sSource + "@2"
        End If

        If CheckBox3.Checked = True Then
            sSource = sSource + "@3"
        End If

        If CheckBox4.Checked = True Then
            sSource = sSource + "@4"
        End If

        If CheckBox5.Checked = True Then
            sSource = sSource + "@5"
        End If

        If CheckBox6.Checked = True Then
            sSource = sSource + "@6"
        End If

        If CheckBox7.Checked = True Then
            sSource = sSource + "@7"
        End If

        If CheckBox8.Checked = True Then
            sSource = sSource + "@8"
        End If

        If CheckBox9.Checked = True Then
            sSource = sSource + "@9"
        End If

        If CheckBox10.Checked = True Then
            sSource = sSource + "@10"
        End If

        If CheckBox11.Checked = True Then
            sSource = sSource + "@11"
        End If

        If CheckBox12.Checked = True Then
            sSource = sSource + "@12"
        End If

        If CheckBox13.Checked = True Then
            sSource = sSource + "@13"
        End If

        If CheckBox14.Checked = True Then
            sSource = sSource + "@14"
        End If

        If CheckBox15.Checked = True Then
            sSource = sSource + "@15"
        End If

        If CheckBox16.Checked = True Then
            sSource = sSource + "@16"
        End If

        If CheckBox17.Checked = True Then
            sSource = sSource + "@17"
        End If

        If CheckBox18.Checked = True Then
            sSource = sSource + "@18"
        End If


        ' An empty Me.Tag means a new round, so the section is simply appended. Append mode
        ' creates the file if it does not exist yet.
        If IsDBNull(Me.Tag) Or Me.Tag = "" Then
            n_file = FreeFile()
            FileOpen(n_file, sSource1, OpenMode.Append)
            ' WriteLine wraps each string in double quotes, which is why both rewrite loops strip
            ' Chr(34) before they compare lines.
            WriteLine(n_file, "WDSR" & Trim(TextBox1.Text) & "S")
            WriteLine(n_file, sSource)
            WriteLine(n_file, "WDER" & Trim(TextBox1.Text) & "E")
            FileClose(n_file)
        End If


        '// If we are modifing the combo --- :-o
        '// Open the original file and read it line by line...
        '// Replace the section correponding to this round number
        '// with its new combo...

        If Me.Tag = "MOD" Then
            ' The file is rewritten through a temp file. Every line is copied, and at the start
            ' marker the new section is written and the old data and end lines are skipped. This
            ' assumes each section is exactly three lines. A file without the marker gets the new
            ' section at its end. Any Tag other than "" or "MOD" writes nothing.
            sTemp = "C:\AFCRT\temp.wk"


            n_file = FreeFile()
            ' The input file and the temp output are open at the same time. The second FreeFile
            ' call comes after the first FileOpen, so it returns a different file number.
            FileOpen(n_file, sSource1, OpenMode.Input)

            n_file1 = FreeFile()
            FileOpen(n_file1, sTemp, OpenMode.Output)

            Do While EOF(n_file) <> True
                sLine = LineInput(n_file)
                ' LineInput returns the raw line with the quotes WriteLine added; stripping them
                ' lets the line compare equal to the_key, and WriteLine adds fresh quotes when the
                ' line is copied out.
                sLine = Replace(sLine, Chr(34), "")
                If sLine <> the_key Then
                    WriteLine(n_file1, sLine)
                Else
                    WriteLine(n_file1, sLine)
                    WriteLine(n_file1, sSource)
                    WriteLine(n_file1, "WDER" & Trim(TextBox1.Text) & "E")
                    sLine = LineInput(n_file)
                    sLine = LineInput(n_file)
                    b_found = True
                End If
            Loop
            ' b_found records whether any start marker matched during the copy.
            If b_found = False Then
                WriteLine(n_file1, the_key)
                WriteLine(n_file1, sSource)
                WriteLine(n_file1, "WDER" & Trim(TextBox1.Text) & "E")
            End If
            FileClose(n_file)
            FileClose(n_file1)

            Application.DoEvents()

            ' The original file is deleted and the temp file copied into its place, then the temp
            ' file is removed. Button6 uses the same fixed temp path.
            Kill(sSource1)

            Application.DoEvents()

            FileCopy(sTemp, sSource1)

            Application.DoEvents()

            Kill(sTemp)

            Application.DoEvents()
        End If

        ' Resetting here means a further save with no new Button5 run closes without writing.
        in_move = 0
        Application.DoEvents()

        Application.DoEvents()
        Me.Close()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Closes without saving. my_moves and in_move keep their values, and the FormClosing
        ' handler empties the list.
        Me.Close()
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            ' Audio.Play called with only a path plays in the background, so the handler does not
            ' wait for the sound to end.
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "1" & ".wav")
            ListBox1.Items.Add(decod_it("@1"))
            ' Setting the state back raises CheckedChanged again with Checked False, which the If
            ' ignores. The box is then ready for the next click and adds nothing more.
            CheckBox1.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub Form4_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Because the list is cleared on close, Form4_Shown finds an empty list unless the list is
        ' filled again before the form is next shown.
        ListBox1.Items.Clear()
    End Sub

    Private Sub Form4_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "2" & ".wav")
            ListBox1.Items.Add(decod_it("@2"))
            CheckBox2.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "3" & ".wav")
            ListBox1.Items.Add(decod_it("@3"))
            CheckBox3.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox4_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox4.CheckedChanged
        If CheckBox4.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "4" & ".wav")
            ListBox1.Items.Add(decod_it("@4"))
            CheckBox4.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox5_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox5.CheckedChanged
        If CheckBox5.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "5" & ".wav")
            ListBox1.Items.Add(decod_it("@5"))
            CheckBox5.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox6_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox6.CheckedChanged
        If CheckBox6.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "6" & ".wav")
            ListBox1.Items.Add(decod_it("@6"))
            CheckBox6.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox7_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox7.CheckedChanged
        If CheckBox7.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "7" & ".wav")
            ListBox1.Items.Add(decod_it("@7"))
            CheckBox7.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox8_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox8.CheckedChanged
        If CheckBox8.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "8" & ".wav")
            ListBox1.Items.Add(decod_it("@8"))
            CheckBox8.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox9_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox9.CheckedChanged
        If CheckBox9.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "9" & ".wav")
            ListBox1.Items.Add(decod_it("@9"))
            CheckBox9.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox10_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox10.CheckedChanged
        If CheckBox10.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "10" & ".wav")
            ListBox1.Items.Add(decod_it("@10"))
            CheckBox10.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox11_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox11.CheckedChanged
        If CheckBox11.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "11" & ".wav")
            ListBox1.Items.Add(decod_it("@11"))
            CheckBox11.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox12_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox12.CheckedChanged
        If CheckBox12.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "12" & ".wav")
            ListBox1.Items.Add(decod_it("@12"))
            CheckBox12.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox13_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox13.CheckedChanged
        If CheckBox13.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "13" & ".wav")
            ListBox1.Items.Add(decod_it("@13"))
            CheckBox13.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox14_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox14.CheckedChanged
        If CheckBox14.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "14" & ".wav")
            ListBox1.Items.Add(decod_it("@14"))
            CheckBox14.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox15_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox15.CheckedChanged
        If CheckBox15.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "15" & ".wav")
            ListBox1.Items.Add(decod_it("@15"))
            CheckBox15.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox16_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox16.CheckedChanged
        If CheckBox16.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "16" & ".wav")
            ListBox1.Items.Add(decod_it("@16"))
            CheckBox16.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    Private Sub CheckBox17_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox17.CheckedChanged
        If CheckBox17.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "17" & ".wav")
            ListBox1.Items.Add(decod_it("@17"))
            CheckBox17.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' This is the last of the 18 handlers and the last one that Button3 triggers.
    ''' </summary>
    Private Sub CheckBox18_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox18.CheckedChanged
        If CheckBox18.Checked = True Then
            My.Computer.Audio.Play("C:\AFCRT\Sounds\" & "18" & ".wav")
            ListBox1.Items.Add(decod_it("@18"))
            CheckBox18.CheckState = CheckState.Unchecked
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Checking each box in turn fires its handler, so the 18 moves are added to the list in the
    ''' order 1 to 18 and every box ends up unchecked. DoEvents between the steps lets pending UI
    ''' messages, such as list repaints, run between additions.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        CheckBox1.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox2.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox3.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox4.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox5.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox6.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox7.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox8.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox9.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox10.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox11.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox12.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox13.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox14.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox15.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox16.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox17.CheckState = CheckState.Checked
        Application.DoEvents()
        CheckBox18.CheckState = CheckState.Checked
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Unchecking raises CheckedChanged, but the handlers act only on a checked box, so this adds
    ''' nothing to the list.
    ''' </summary>
    Public Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        CheckBox1.CheckState = CheckState.Unchecked
        CheckBox2.CheckState = CheckState.Unchecked
        CheckBox3.CheckState = CheckState.Unchecked
        CheckBox4.CheckState = CheckState.Unchecked
        CheckBox5.CheckState = CheckState.Unchecked
        CheckBox6.CheckState = CheckState.Unchecked
        CheckBox7.CheckState = CheckState.Unchecked
        CheckBox8.CheckState = CheckState.Unchecked
        CheckBox9.CheckState = CheckState.Unchecked
        CheckBox10.CheckState = CheckState.Unchecked
        CheckBox11.CheckState = CheckState.Unchecked
        CheckBox12.CheckState = CheckState.Unchecked
        CheckBox13.CheckState = CheckState.Unchecked
        CheckBox14.CheckState = CheckState.Unchecked
        CheckBox15.CheckState = CheckState.Unchecked
        CheckBox16.CheckState = CheckState.Unchecked
        CheckBox17.CheckState = CheckState.Unchecked
        CheckBox18.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Re-encodes the entire list into my_moves(0), after first appending a separator line unless a
    ''' flag suppresses it. For a list [A, B, separator, C], the result is the codes of any checked
    ''' boxes, then decod_back(A) &amp; decod_back(B) &amp; "#" &amp; decod_back(C).
    ''' </summary>
    Public Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click

        Dim i As Integer
        Dim sSource As String

        sSource = ""


        ' An empty list leaves my_moves and in_move untouched. This is how a double-click removal
        ' of the last item ends.
        If ListBox1.Items.Count = 0 Then
            MsgBox("Select the moves before add them!!!")
            Exit Sub
        End If


        '// Determining what moves are checked.....

        If CheckBox1.Checked = True Then
            sSource = sSource + "@1"
        End If

        If CheckBox2.Checked = True Then
            sSource = sSource + "@2"
        End If

        If CheckBox3.Checked = True Then
            sSource = sSource + "@3"
        End If

        If CheckBox4.Checked = True Then
            sSource = sSource + "@4"
        End If

        If CheckBox5.Checked = True Then
            sSource = sSource + "@5"
        End If

        If CheckBox6.Checked = True Then
            sSource = sSource + "@6"
        End If

        If CheckBox7.Checked = True Then
            sSource = sSource + "@7"
        End If

        If CheckBox8.Checked = True Then
            sSource = sSource + "@8"
        End If

        If CheckBox9.Checked = True Then
            sSource = sSource + "@9"
        End If

        If CheckBox10.Checked = True Then
            sSource = sSource + "@10"
        End If

        If CheckBox11.Checked = True Then
            sSource = sSource + "@11"
        End If

        If CheckBox12.Checked = True Then
            sSource = sSource + "@12"
        End If

        If CheckBox13.Checked = True Then
            sSource = sSource + "@13"
        End If

        If CheckBox14.Checked = True Then
            sSource = sSource + "@14"
        End If

        If CheckBox15.Checked = True Then
            sSource = sSource + "@15"
        End If

        If CheckBox16.Checked = True Then
            sSource = sSource + "@16"
        End If

        If CheckBox17.Checked = True Then
            sSource = sSource + "@17"
        End If

        If CheckBox18.Checked = True Then
            sSource = sSource + "@18"
        End If

        ' A separator line closes the current combo unless b_list_filled or b_removing is set. The
        ' double-click removal sets b_removing so that its re-encoding adds no separator, and clears
        ' it again afterwards.
        If b_list_filled = True Or b_removing = True Then

        Else
            ListBox1.Items.Add("==================================")
        End If

        ' The flag is cleared after one use, so it suppresses the separator for the next run only.
        b_list_filled = False

        Application.DoEvents()

        i = 0

        ' The condition holds for either value of b_flag_2, so all slots are emptied and in_move
        ' is reset on every run.
        If b_flag_2 = True Or b_flag_2 = False Then
            For i = 0 To UBound(my_moves)

                ' empty everthing !!!!

                my_moves(i) = ""
                in_move = 0
            Next

        End If

        ' Each item is read by selecting it and taking ListBox1.Text. Any line containing "==="
        ' counts as a separator and becomes "#", and every other line goes through decod_back.
        ' Selecting raises SelectedIndexChanged, whose handler does nothing, and the last item is
        ' left selected.
        For i = 0 To ListBox1.Items.Count - 1
            ListBox1.SelectedIndex = i
            If InStr(ListBox1.Text, "===") > 0 Then
                sSource = sSource + "#"
            Else
                sSource = sSource + decod_back(ListBox1.Text)
            End If
        Next

        ' When my_moves has at least one slot, in_move is 0 after the clearing loop. The full
        ' encoding therefore lands in slot 0 and in_move becomes 1, so repeated runs overwrite
        ' slot 0 rather than filling more slots.
        my_moves(in_move) = sSource
        in_move = in_move + 1

        ' Unchecks all boxes, ready for the next combo.
        Button4_Click(sender, e)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Shows the double-clicked item's text, removes it, and reruns Button5 with b_removing set so
    ''' the remaining list is re-encoded into my_moves(0) without a new separator. in_move is zeroed
    ''' first, so if the list is now empty Button5 returns early and a later save writes nothing.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        If ListBox1.SelectedItem Is Nothing Then
            Exit Sub
        End If
        MsgBox(ListBox1.SelectedItem.ToString)
        ListBox1.Items.Remove(ListBox1.SelectedItem)
        Application.DoEvents()
        in_move = 0
        b_removing = True
        Application.DoEvents()
        Button5_Click(sender, e)
        b_removing = False
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Deletes the section for the round in TextBox1 by copying the file to the temp path without
    ''' it, then replacing the original, clearing the list and closing. The round number is not
    ''' validated here.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Dim i As Integer
        Dim the_key As String
        Dim n_file As Integer
        Dim n_file1 As Integer
        Dim sSource As String
        Dim sSource1 As String
        Dim sLine As String
        Dim sTemp As String
        Dim n_ck As Integer

        sSource1 = ""
        n_file = 0
        sSource = ""
        sLine = ""
        sTemp = ""
        n_file1 = 0
        the_key = ""
        n_ck = 0
        i = 0

        n_ck = MsgBox("Clear Round " & TextBox1.Text.Trim & " ?", MsgBoxStyle.OkCancel)

        If n_ck <> MsgBoxResult.Ok Then
            Exit Sub
        End If

        ' What are we going to do here.....
        ' 1 - Get the file .... (open it)
        ' 2 - open a new temp file (create it)


        b_flag_2 = False
        Application.DoEvents()


        ' The same Form3.Tag path as Button1 names the file to rewrite.
        If Not IsDBNull(Form3.Tag) And Form3.Tag <> "" Then
            sSource1 = Form3.Tag
        End If


        the_key = "WDSR" & Trim(TextBox1.Text) & "S"

        sTemp = "C:\AFCRT\temp.wk"


        n_file = FreeFile()
        FileOpen(n_file, sSource1, OpenMode.Input)

        n_file1 = FreeFile()
        FileOpen(n_file1, sTemp, OpenMode.Output)

        ' Works like the "MOD" rewrite, but the matching section is dropped: the marker line is
        ' not copied, and the two LineInput calls consume the next two lines. This assumes each
        ' section is exactly three lines.
        Do While EOF(n_file) <> True
            sLine = LineInput(n_file)
            sLine = Replace(sLine, Chr(34), "")
            If sLine <> the_key Then
                WriteLine(n_file1, sLine)
            Else
                sLine = LineInput(n_file)
                sLine = LineInput(n_file)
            End If
        Loop
        FileClose(n_file)
        FileClose(n_file1)

        Application.DoEvents()

        ' The original file is replaced through the shared temp path in the same delete, copy,
        ' delete order as Button1.
        Kill(sSource1)

        Application.DoEvents()

        FileCopy(sTemp, sSource1)

        Application.DoEvents()

        Kill(sTemp)

        Application.DoEvents()

        ' Only the list is cleared; my_moves is left as it was.
        ListBox1.Items.Clear()

        Application.DoEvents()
        Me.Close()

    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Dim pos_v As Integer = 0

        Dim pos_v1 As Integer = 0

        Dim sCad As String = ""

        Dim mvz() As String

        '// -------------------------------------------------------------


        ListBox1.Items.Clear()
        Application.DoEvents()

        For pos_v = 0 To UBound(my_moves)

            If Not IsDBNull(my_moves(pos_v)) And my_moves(pos_v) <> "" Then
                mvz = Split(my_moves(pos_v), "@")

                For pos_v1 = 0 To UBound(mvz)
                    ' The empty piece before the first "@" is skipped here.
                    If IsDBNull(mvz(pos_v1)) = True Or mvz(pos_v1) = "" Then
                        Continue For
                    End If

                    sCad = Trim(mvz(pos_v1))

                    ' A "#" attached to a code marks the end of a combo. It is removed before
                    ' decoding, and a separator line is added after the decoded item.
                    If InStr(sCad, "#") > 0 Then
                        sCad = Replace(sCad, "#", "")
                        ListBox1.Items.Add(decod_it("@" & sCad))
                        ListBox1.Items.Add("==================================")
                    Else
                        ListBox1.Items.Add(decod_it("@" & sCad))
                    End If

                Next

            End If

        Next


    End Sub

    ''' <summary>
    ''' Items already in the list when the form is shown are encoded into my_moves, so Save has
    ''' something to write without pressing Add Combo. This also appends a separator unless
    ''' b_list_filled or b_removing is set.
    ''' </summary>
    Private Sub Form4_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Button5 also empties my_moves and stores the new encoding in slot 0, replacing whatever
        ' the array held before the form was shown.
        If ListBox1.Items.Count > 0 Then
            Button5_Click(sender, e)
        End If

    End Sub



End Class
End Namespace
