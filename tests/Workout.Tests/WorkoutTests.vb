Namespace VELDANIA
''' <summary>
''' End-to-end tests that start the program through Driver's Run_Program and act on Form3 and the
''' modal Form4 step by step, while message boxes are answered and their texts collected in
''' Messages. Form4 is opened with Open so that the later steps run inside its modal loop. Results
''' are kept in locals set inside the steps and asserted after the run ends. The expected file
''' contents are built with Section, and my_moves(0) is checked for the encoded combos.
''' </summary>
Public Class WorkoutTests
    Private Const Separator As String = "=================================="
    ''' <summary>
    ''' The name is a new GUID for each instance, and xUnit builds a new instance for each test, so
    ''' the tests never share a file; the tests that expect no file rely on this.
    ''' </summary>
    Private ReadOnly wk As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".wk")

    Private Function Workout() As String()
        Return File.ReadAllLines(wk)
    End Function

    <Fact>
    Public Sub Workout_Window_Opens_Round_Definition_To_Add_Or_Modify()
        ' Only round 2 exists; Add is used for round 4, which needs nothing from the file.
        File.WriteAllLines(wk, Section(2, "@1@2#"))
        Dim add_mode As Object = Nothing, add_round As String = "", mod_mode As Object = Nothing
        Dim shown() As String = Nothing
        Run_Program(Sub() Choose(wk, "4"),
                    Sub() Open("Form3", "Button2"),
                    Sub()
                        add_mode = Application.OpenForms("Form4").Tag
                        add_round = Box(Of TextBox)("Form4", "TextBox1").Text
                        Click("Form4", "Button2")
                    End Sub,
                    Sub() Choose(wk, "2"),
                    Sub() my_moves(0) = "",
                    Sub() Open("Form3", "Button3"),
                    Until(Function() my_moves(0) <> ""),
                    Sub()
                        ' my_moves(0) was cleared before Modify, so the Until step waits until
                        ' Form4 has encoded its list, which happens when it is first shown.
                        mod_mode = Application.OpenForms("Form4").Tag
                        shown = Items()
                        Click("Form4", "Button2")
                    End Sub)
        Assert.Equal("", add_mode)
        Assert.Equal("4", add_round)
        Assert.Equal("MOD", mod_mode)
        ' "@1@2#" splits into "1" and "2#", which decode to Cross and Jab; the "#" adds the
        ' separator after Jab.
        Assert.Equal({"Cross", "Jab", Separator}, shown)
        ' The filled list encodes back to the same code without an extra separator, because
        ' Button3 set b_list_filled.
        Assert.Equal("@1@2#", my_moves(0))
    End Sub

    <Fact>
    Public Sub Modify_Of_A_Missing_Round_Is_Refused()
        File.WriteAllLines(wk, Section(2, "@1#"))
        ' A plain click is enough here because no Form4 opens: "WDSR7S" is not found, so Button3
        ' shows its message and returns.
        Run_Program(Sub() Choose(wk, "7"), Sub() Click("Form3", "Button3"))
        Assert.Equal({"Round 7 is not in the workout file !!"}, Messages)
    End Sub

    <Fact>
    Public Sub Strike_Boxes_Add_Their_Strikes_And_Untick()
        Dim after_one() As String = Nothing, after_all() As String = Nothing, ticked As Boolean = True
        Run_Program(Sub() Choose(wk, "1"),
                    Sub() Open("Form3", "Button2"),
                    Sub()
                        ' Ticking box 3 adds its strike at once, so the list holds just Left Hook.
                        Tick(3)
                        after_one = Items()
                        Click("Form4", "Button3")
                        Click("Form4", "Button4")
                        after_all = Items()
                        ' Every box is untick again after its strike is added.
                        ticked = Enumerable.Range(1, 18).Any(Function(n) Box(Of CheckBox)("Form4", "CheckBox" & n).Checked)
                        Click("Form4", "Button2")
                    End Sub)
        Assert.Equal({"Left Hook"}, after_one)
        ' 19 items are the earlier Left Hook followed by the 18 strikes in code order, so index n
        ' holds the strike with code "@n".
        Assert.Equal(19, after_all.Length)
        Assert.Equal({"Cross", "Jab", "Left Hook"}, after_all.Skip(1).Take(3))
        Assert.Equal({"Rigth Front Kick", "Right Middle Kick"}, {after_all(12), after_all(18)})
        Assert.False(ticked)
    End Sub

    <Fact>
    Public Sub Add_Combo_Encodes_The_List_With_A_Separator()
        Dim shown() As String = Nothing
        Run_Program(Sub() Choose(wk, "1"),
                    Sub() Open("Form3", "Button2"),
                    Sub()
                        ' Box 2 is ticked twice, which works because it unticks after each add, so
                        ' Jab appears twice.
                        Tick(2, 18, 2)
                        Click("Form4", "Button5")
                        shown = Items()
                        Click("Form4", "Button2")
                    End Sub)
        Assert.Equal({"Jab", "Right Middle Kick", "Jab", Separator}, shown)
        Assert.Equal("@2@18@2#", my_moves(0))
    End Sub

    <Fact>
    Public Sub Double_Click_Removes_A_Strike_And_Reencodes()
        Dim shown() As String = Nothing, after_removal() As String = Nothing
        Run_Program(Sub() Choose(wk, "1"),
                    Sub() Open("Form3", "Button2"),
                    Sub()
                        Tick(1, 2, 3)
                        Click("Form4", "Button5")
                        ' Index 1 is Jab; its removal shows its name, which Messages records.
                        Double_Click(1)
                        shown = Items()
                        Tick(4)
                        Click("Form4", "Button5")
                        after_removal = Items()
                        Click("Form4", "Button2")
                    End Sub)
        Assert.Equal({"Jab"}, Messages)
        Assert.Equal({"Cross", "Left Hook", Separator}, shown)
        ' A combo added after a removal still gets its separator.
        Assert.Equal({"Cross", "Left Hook", Separator, "Right Hook", Separator}, after_removal)
        ' The combo "@1@3#" keeps its single "#" after the removal, and the new combo becomes
        ' "@4#".
        Assert.Equal("@1@3#@4#", my_moves(0))
    End Sub

    <Fact>
    Public Sub Save_Appends_A_New_Round_And_Replaces_A_Modified_One_In_Place()
        File.WriteAllLines(wk, Section(1, "@9#"))
        Dim added() As String = Nothing
        Run_Program(Sub() Choose(wk, "3"),
                    Sub() Open("Form3", "Button2"),
                    Sub()
                        Tick(1, 2, 3)
                        Click("Form4", "Button5")
                        ' Save asks "Save Round 3 ?", which the driver answers OK; round 3 is
                        ' absent, so its section goes after round 1.
                        Click("Form4", "Button1")
                    End Sub,
                    Sub()
                        added = Workout()
                        ' Round 5 follows round 3, so the later save must replace round 3 where it
                        ' stands and not append it.
                        File.AppendAllLines(wk, Section(5, "@4#"))
                    End Sub,
                    Sub() Open("Form3", "Button3"),
                    Until(Function() my_moves(0) <> ""),
                    Sub()
                        ' The list reads Cross, Jab, Left Hook, separator, so index 2 removes Left
                        ' Hook and leaves "@1@2#".
                        Double_Click(2)
                        Click("Form4", "Button1")
                    End Sub,
                    Sub() Choose(wk, "5"),
                    Sub() Open("Form3", "Button3"),
                    Until(Function() my_moves(0) <> ""),
                    Sub()
                        ' A modified round saved under a number the file lacks is added.
                        Box(Of TextBox)("Form4", "TextBox1").Text = "6"
                        Click("Form4", "Button1")
                    End Sub)
        Assert.Equal(Section(1, "@9#").Concat(Section(3, "@1@2@3#")), added)
        ' Round 6 receives round 5's moves and is added at the end of the file.
        Assert.Equal(Section(1, "@9#").Concat(Section(3, "@1@2#")).Concat(Section(5, "@4#")).Concat(Section(6, "@4#")), Workout())
        Assert.Equal({"Save Round 3 ?", "Left Hook", "Save Round 3 ?", "Save Round 6 ?"}, Messages)
    End Sub

    <Fact>
    Public Sub Save_Refuses_A_Blank_Or_Non_Numeric_Round_And_Add_Combo_An_Empty_List()
        Dim still_open As Boolean
        Run_Program(Sub() Choose(wk, ""),
                    Sub() Open("Form3", "Button2"),
                    Sub()
                        Click("Form4", "Button5")
                        Tick(1)
                        Click("Form4", "Button5")
                        ' TextBox1 is blank because Choose gave an empty round number.
                        Click("Form4", "Button1")
                        Box(Of TextBox)("Form4", "TextBox1").Text = "x"
                        Click("Form4", "Button1")
                        Box(Of TextBox)("Form4", "TextBox1").Text = "3"
                        ' Cancelling the confirmation leaves Form4 open and writes nothing;
                        ' Run_Program sets Answer back to OK at the start of each run.
                        Answer = "Cancel"
                        Click("Form4", "Button1")
                        still_open = Application.OpenForms("Form4") IsNot Nothing
                    End Sub)
        Assert.Equal({"Select the moves before add them!!!", "Round Number can not be blank !!",
                      "Round Number must be numeric!!", "Save Round 3 ?"}, Messages)
        Assert.True(still_open)
        Assert.False(File.Exists(wk))
    End Sub

    <Fact>
    Public Sub Clear_Round_Removes_Its_Section()
        File.WriteAllLines(wk, Section(1, "@9#").Concat(Section(3, "@1@2#")).Concat(Section(5, "@4#")))
        Run_Program(Sub() Choose(wk, "3"),
                    Sub() Open("Form3", "Button3"),
                    Sub() Click("Form4", "Button6"))
        Assert.Equal(Section(1, "@9#").Concat(Section(5, "@4#")), Workout())
        Assert.Equal({"Clear Round 3 ?"}, Messages)
    End Sub

    <Fact>
    Public Sub Cancel_Closes_Without_Saving()
        Dim closed As Boolean
        Run_Program(Sub() Choose(wk, "3"),
                    Sub() Open("Form3", "Button2"),
                    Sub()
                        Tick(1)
                        Click("Form4", "Button5")
                        ' Button2 closes Form4 without a save prompt, so Messages stays empty and
                        ' no file appears.
                        Click("Form4", "Button2")
                    End Sub,
                    Sub() closed = Application.OpenForms("Form4") Is Nothing)
        Assert.True(closed)
        Assert.False(File.Exists(wk))
    End Sub
End Class
End Namespace
