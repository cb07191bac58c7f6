Imports SellaLia
Imports System.Windows.Forms

Public Module Window_Control_Routines

    Public Sub update_text_On_Change(ByVal change As Boolean, ByVal Textbox As TextBox, ByVal newstring As String)
        ' An empty box is filled even when change is False, so a newly opened window still shows
        ' the value.
        If change = True OrElse Textbox.Text = "" Then Textbox.Text = newstring
    End Sub

    Public Delegate Function Tostring_Delegate() As String

    Public Sub update_text_On_Change(ByVal change As Boolean, ByVal Textbox As TextBox, ByVal tostring_del As Tostring_Delegate)
        ' The delegate is called only when the text is replaced.
        If change = True OrElse Textbox.Text = "" Then Textbox.Text = tostring_del()
    End Sub

    Public Function update_text_On_Change_R(ByVal change As Boolean, ByVal Textbox As TextBox, ByVal tostring_del As Tostring_Delegate) As Boolean
        'Function is used on occasions when a Mathematical calculation is based on the change of this value. used for scaling and translation.
        If change = True OrElse Textbox.Text = "" Then Textbox.Text = tostring_del() : Return True
        ' Reached only when the text was kept, because the single-line If runs the assignment and
        ' Return True together.
        Return False
    End Function

    Public Delegate Function Tostring2_Delegate(ByVal format As String) As String

    Public Sub update_text_On_Change(ByVal change As Boolean, ByVal Textbox As TextBox, ByVal tostring_del As Tostring2_Delegate, ByVal Format As String)
        If change = True Then Textbox.Text = tostring_del(Format)
    End Sub

    ''' <summary>
    ''' Unlike the overloads without a format, an empty box is not filled here; only change = True
    ''' replaces the text and returns True.
    ''' </summary>
    Public Function update_text_On_Change_R(ByVal change As Boolean, ByVal Textbox As TextBox, ByVal tostring_del As Tostring2_Delegate, ByVal Format As String) As Boolean
        'Function is used on occasions when a Mathematical calculation is based on the change of this value. used for scaling and translation.
        If change = True Then Textbox.Text = tostring_del(Format) : Return True
        Return False
    End Function


    Public Delegate Sub Process_Packet_Compare_Delegate(ByVal Next_Message As SV_Process_Packet_Message, ByVal Prev_Message As SV_Process_Packet_Message)
    Public Delegate Sub Process_Packet_Monitor_Delegate(ByVal Next_Message As SV_Process_Packet_Message)


End Module
