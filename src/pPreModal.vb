''' <summary>
''' An empty form that, once shown, shows varForm as a dialog and closes after it (mForms.OpenModal).
''' </summary>
Public Class pPreModal
    Inherits Form

    Public varForm As Form

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        varForm.ShowDialog()
        Close()
    End Sub
End Class
