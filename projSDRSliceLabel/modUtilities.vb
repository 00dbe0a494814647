Module modUtilities

    ''' <summary>
    ''' Reads the Point.ToString form, e.g. "{X=120,Y=40}".
    ''' </summary>
    Friend Function StringToPoint(ByVal strPoint As String) As Point
        Dim parts As String() = strPoint.Trim("{"c, "}"c).Split(","c)
        Return New Point(CInt(parts(0).Substring(2)), CInt(parts(1).Substring(2)))
    End Function

    ''' <summary>
    ''' Appends the exception to the log file in the program's per-user data folder and, when
    ''' ShowMessage is True, also shows its message to the user.
    ''' </summary>
    Friend Sub LogException(ByVal ex As Exception, ByVal ShowMessage As Boolean)
        IO.File.AppendAllText(IO.Path.Combine(MyInfo.DataFolder, MyName & ".log"), Now.ToString("s") & "  " & ex.ToString & vbNewLine)
        If ShowMessage Then MsgBox(ex.Message, MsgBoxStyle.Exclamation, MyName)
    End Sub

End Module
