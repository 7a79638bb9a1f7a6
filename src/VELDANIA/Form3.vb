Namespace VELDANIA
''' <summary>
''' Workout window. Me.Tag holds the chosen workout file's path, which Form4 reads to save and
''' clear rounds; Add Round and Modify Round open Form4 for the round number given here.
''' </summary>
Public Class Form3

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            TextBox1.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        Me.Tag = TextBox1.Text.Trim
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Show_Round(New Form4, "")
    End Sub

    ''' <summary>
    ''' Reads this round's section from the workout file and puts its strikes into Form4's list,
    ''' a separator after each combo, then opens Form4 to replace the section.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim n_file As Integer
        Dim sLine As String
        Dim sMoves As String = Nothing
        Dim the_key As String = "WDSR" & Trim(TextBox2.Text) & "S"
        Dim round As New Form4

        If Me.Tag <> "" AndAlso My.Computer.FileSystem.FileExists(Me.Tag) Then
            n_file = FreeFile()
            FileOpen(n_file, Me.Tag, OpenMode.Input)
            Do While EOF(n_file) <> True
                sLine = Replace(LineInput(n_file), Chr(34), "")
                If sLine = the_key And EOF(n_file) <> True Then
                    sMoves = Replace(LineInput(n_file), Chr(34), "")
                    Exit Do
                End If
            Loop
            FileClose(n_file)
        End If

        If sMoves Is Nothing Then
            MsgBox("Round " & Trim(TextBox2.Text) & " is not in the workout file !!")
            Exit Sub
        End If

        For Each sCode As String In Split(sMoves, "@")
            If sCode <> "" Then
                round.ListBox1.Items.Add(decod_it("@" & Replace(sCode, "#", "")))
                If InStr(sCode, "#") > 0 Then
                    round.ListBox1.Items.Add("==================================")
                End If
            End If
        Next

        ' The list already holds its separators, so Form4's encoding on showing adds none.
        b_list_filled = True
        Show_Round(round, "MOD")
    End Sub

    ''' <summary>
    ''' Each round is defined in a new Form4, which encodes its list when it is first shown.
    ''' </summary>
    Private Sub Show_Round(ByVal round As Form4, ByVal s_mode As String)
        round.Tag = s_mode
        round.TextBox1.Text = Trim(TextBox2.Text)
        round.ShowDialog()
        round.Dispose()
    End Sub

End Class
End Namespace
