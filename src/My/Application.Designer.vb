Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.CalcWidthSum.frmCalcOuterWidth
        End Sub
    End Class
End Namespace
