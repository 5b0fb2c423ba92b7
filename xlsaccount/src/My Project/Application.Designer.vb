Namespace My
    ''' <summary>
    ''' The start: the program opens F_XLSAccount and ends when it closes.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.xlsaccount.F_XLSAccount
        End Sub
    End Class
End Namespace
