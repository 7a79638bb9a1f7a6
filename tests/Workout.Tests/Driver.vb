Imports System.Reflection

Namespace VELDANIA
''' <summary>
''' Runs the program from its start and drives its windows from two timers: one answers each
''' message box with the button named in Answer, noting its text, the other runs the next step.
''' Once the steps are done, or after 30 seconds, the open windows are closed.
''' </summary>
Public Module Driver
    Public Messages As New List(Of String)
    Public Answer As String

    Public Sub Run_Program(ByVal ParamArray steps() As Action)
        Dim n As Integer = 0
        Dim busy As Boolean = False
        Dim finished As Boolean = False
        Dim failure As Exception = Nothing
        Dim deadline As Date = Now.AddSeconds(30)
        Messages.Clear()
        Answer = "OK"
        ' Each run has its own thread, so its own default Form3 and Form4. Mono's loop does not
        ' always end when its main window closes, so the run ends when its last window does.
        Dim ui As New Threading.Thread(
            Sub()
                Dim t As New Timer With {.Interval = 50}
                Dim answers As New Timer With {.Interval = 50}
                AddHandler answers.Tick, Sub()
                                             For Each f As Form In Application.OpenForms
                                                 If f.GetType().Name = "MessageBoxForm" Then
                                                     Messages.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                                     For Each c As Control In f.Controls
                                                         If c.Text = Answer Then CType(c, Button).PerformClick()
                                                     Next
                                                     Exit Sub
                                                 End If
                                             Next
                                         End Sub
                AddHandler t.Tick, Sub()
                                       If busy Then Exit Sub
                                       If failure Is Nothing And n < steps.Length And Now < deadline Then
                                           busy = True
                                           n += 1
                                           ' Pending messages, such as a window's Shown, are handled first.
                                           Application.DoEvents()
                                           Try
                                               steps(n - 1)()
                                           Catch ex As Retry
                                               n -= 1
                                           Catch ex As Exception
                                               failure = ex
                                           End Try
                                           busy = False
                                       ElseIf Application.OpenForms.Count > 0 Then
                                           Application.OpenForms(Application.OpenForms.Count - 1).Close()
                                       Else
                                           t.Stop()
                                           answers.Stop()
                                           finished = True
                                       End If
                                   End Sub
                answers.Start()
                t.Start()
                Module1.Main()
                finished = True
            End Sub) With {.IsBackground = True}
        ui.SetApartmentState(Threading.ApartmentState.STA)
        ui.Start()
        Do Until finished Or Now > deadline.AddSeconds(10)
            Threading.Thread.Sleep(50)
        Loop
        If failure IsNot Nothing Then Throw New Exception("Step " & n & " failed", failure)
        Assert.True(finished)
        Assert.Equal(steps.Length, n)
    End Sub

    Public Class Retry
        Inherits Exception
    End Class

    ''' <summary>
    ''' A step that waits, being run again at each tick until the condition holds.
    ''' </summary>
    Public Function Until(ByVal ready As Func(Of Boolean)) As Action
        Return Sub()
                   If Not ready() Then Throw New Retry()
               End Sub
    End Function

    Public Function Box(Of T As Control)(ByVal form_name As String, ByVal name As String) As T
        Return CType(Application.OpenForms(form_name).Controls(name), T)
    End Function

    Public Sub Click(ByVal form_name As String, ByVal name As String)
        Box(Of Button)(form_name, name).PerformClick()
    End Sub

    ''' <summary>
    ''' Clicks a button that opens a modal window, from the message loop, so that the next steps
    ''' run inside that window's loop.
    ''' </summary>
    Public Sub Open(ByVal form_name As String, ByVal name As String)
        Application.OpenForms(form_name).BeginInvoke(Sub() Click(form_name, name))
    End Sub

    Public Sub Choose(ByVal file As String, ByVal round As String)
        Box(Of TextBox)("Form3", "TextBox1").Text = file
        Box(Of TextBox)("Form3", "TextBox2").Text = round
    End Sub

    Public Sub Tick(ByVal ParamArray boxes() As Integer)
        For Each n As Integer In boxes
            Box(Of CheckBox)("Form4", "CheckBox" & n).Checked = True
        Next
    End Sub

    Public Function Items() As String()
        Return Box(Of ListBox)("Form4", "ListBox1").Items.Cast(Of String)().ToArray()
    End Function

    Public Sub Double_Click(ByVal index As Integer)
        Dim list As ListBox = Box(Of ListBox)("Form4", "ListBox1")
        list.SelectedIndex = index
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' A round's section as Form4 writes it: quoted start marker, strike codes and end marker.
    ''' </summary>
    Public Function Section(ByVal round As Integer, ByVal moves As String) As String()
        Return {"""WDSR" & round & "S""", """" & moves & """", """WDER" & round & "E"""}
    End Function
End Module
End Namespace
