' Common_App: what the whole program shares: reporting errors nothing else caught, and the About box.
Public Module Common_App

    ''' <summary>
    ''' Shows only the exception's message, without its type or stack trace, in an error box titled
    ''' with the product name.
    ''' </summary>
    Public Sub ThreadException_Handler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        MessageBox.Show(e.Exception.Message, Application.ProductName & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Sub UnhandledException_Handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' ExceptionObject is typed as Object, so it is cast to Exception to read its Message for
        ' the same kind of error box.
        MessageBox.Show(DirectCast(e.ExceptionObject, Exception).Message, Application.ProductName & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Sub Show_About_Box()
        ' Puts the product name and the assembly version on separate lines.
        MessageBox.Show(My.Application.Info.ProductName & vbCrLf & "Version " & My.Application.Info.Version.ToString, "About " & My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Module
