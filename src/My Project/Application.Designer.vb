Namespace My
    Partial Friend Class MyApplication
        ''' <summary>fSplash is the main form; it shows fPrincipal itself.</summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ValviZa.fSplash
        End Sub
    End Class
End Namespace
