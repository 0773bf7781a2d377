Namespace My
    ' The compiler supplies the rest of My.MyApplication (MyType WindowsForms); this names the
    ' window it starts.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.LogPlot2._0.Hintergrund
        End Sub
    End Class
End Namespace
