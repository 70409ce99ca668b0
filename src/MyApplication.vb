Namespace My
    ''' <summary>
    ''' The start: frmMain is the main window.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Drataza.frmMain
        End Sub
    End Class
End Namespace
