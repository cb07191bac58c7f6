' Comm_Setup: the port dialog. It lists the serial ports, opens the chosen one and hands it to
' the main window through COM; Cancel leaves without a port.
Imports System.IO.Ports

Public Class Comm_Setup

    ''' <summary>
    ''' The port opened last, a new COM_Resource for each opening. Nothing until a port has opened.
    ''' </summary>
    Public COM As COM_Resource

    ''' <summary>
    ''' Opens the saved port without showing the dialog. False when none is saved or it won't open.
    ''' </summary>
    Public Function TryOpenWithDefaults(ByVal port As String) As Boolean
        Dim errormsg As String = ""
        Return port <> "" AndAlso Open_Port(port, errormsg)
    End Function

    Protected Function Open_Port(ByVal port As String, ByRef errormsg As String) As Boolean
        Dim New_COM As New COM_Resource
        If New_COM.OpenComPort(port, errormsg) = False Then
            Return False
        End If
        COM = New_COM
        Return True
    End Function

    Protected Sub Comm_Setup_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Visible Then
            ' The list is read again each time the dialog opens, and the last port used is chosen.
            cbxCOM_Port.Items.Clear()
            cbxCOM_Port.Items.AddRange(SerialPort.GetPortNames())
            If IsNothing(COM) Then
                cbxCOM_Port.Text = My.Settings.Serial_Port
            Else
                cbxCOM_Port.Text = COM.Last_COM_Port_Used
            End If
            If cbxCOM_Port.Text = "" AndAlso cbxCOM_Port.Items.Count > 0 Then
                cbxCOM_Port.SelectedIndex = 0
            End If
        End If
    End Sub

    Protected Sub btnOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Dim errormsg As String = ""
        Dim port As String = cbxCOM_Port.Text
        If Open_Port(port, errormsg) Then
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            MessageBox.Show(Me, errormsg, "Port " & port & " could not be opened", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
End Class
