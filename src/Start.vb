Namespace My
    ' The start: the application framework opens the default instance of Form31, which the module
    ' JK_Module_Towary works on.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JK_Aktualizacja_Cech.Form31
        End Sub
    End Class
End Namespace
