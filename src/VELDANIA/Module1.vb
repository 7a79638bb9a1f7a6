Namespace VELDANIA
''' <summary>
''' State shared by the workout window (Form3) and the round definition dialog (Form4), and the
''' program's start.
''' </summary>
Public Module Module1
    ''' <summary>
    ''' Encoded combos of the round being defined: strike codes "@n", each combo closed by "#".
    ''' </summary>
    Public my_moves(99) As String

    ''' <summary>
    ''' Set by the caller that fills Form4's list, so that encoding it adds no separator.
    ''' </summary>
    Public b_list_filled As Boolean
    Public b_flag_2 As Boolean
    ''' <summary>
    ''' Set by a removal in Form4 while it re-encodes the list, so that no separator is added.
    ''' </summary>
    Public b_removing As Boolean

    ''' <summary>
    ''' Strike names in the order of their codes: "@1" is the first, as CheckBox1 to CheckBox18
    ''' show them.
    ''' </summary>
    Private ReadOnly strikes() As String = {"Cross", "Jab", "Left Hook", "Right Hook", "Left Uppercut",
        "Right Uppercut", "Left Elbow", "Right Elbow", "Left Knee", "Right Knee", "Left Front Kick",
        "Rigth Front Kick", "Left High Round Kick", "Right Hijgh Round Kick", "Left Low Kick",
        "Right Low Kick", "Left Middle Kick", "Right Middle Kick"}

    ''' <summary>
    ''' The workout file's strike code "@n" to the strike's name; an unknown code gives "".
    ''' </summary>
    Public Function decod_it(ByVal s_code As String) As String
        Dim n As Integer = Val(Replace(s_code, "@", ""))
        If n < 1 Or n > strikes.Length Then
            Return ""
        End If
        Return strikes(n - 1)
    End Function

    ''' <summary>
    ''' A strike's name back to its code "@n"; an unknown name gives "".
    ''' </summary>
    Public Function decod_back(ByVal s_name As String) As String
        Dim n As Integer = Array.IndexOf(strikes, Trim(s_name))
        If n < 0 Then
            Return ""
        End If
        Return "@" & (n + 1)
    End Function

    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(Form3)
    End Sub
End Module
End Namespace
