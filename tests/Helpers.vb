Module Helpers

    ''' <summary>
    ''' A first run: no windows left open by another test, no settings and no labels file.
    ''' </summary>
    Sub FreshStart()
        For Each frm As Form In Application.OpenForms.OfType(Of Form).ToArray
            frm.Close()
        Next
        If MyInfo Is Nothing Then MyInfo = New ProgramInformation
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\" & MyTrademark & "\" & MyName, False)
        IO.File.Delete(IO.Path.Combine(MyInfo.DataFolder, "SliceLabels.csv"))
    End Sub

    Function OpenLabelWindow() As frmSliceLabels
        Dim frm As New frmSliceLabels
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' Handles window messages until the condition holds or the seconds have passed.
    ''' </summary>
    Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition() OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return condition()
    End Function

End Module
