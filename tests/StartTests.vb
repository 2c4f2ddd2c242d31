<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests

    <Fact>
    Public Sub MyApplicationMakesTheMainFormWithItsInfoText()
        ' MyApplication is not public, so it is found by name and built through its non-public
        ' constructor.
        Dim appType = GetType(CalcWidthSum.frmCalcOuterWidth).Assembly.GetType("CalcWidthSum.My.MyApplication")
        Dim app = Activator.CreateInstance(appType, True)
        ' OnCreateMainForm sets MainForm, which is read back here.
        appType.GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
        Dim form = CType(appType.GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app), CalcWidthSum.frmCalcOuterWidth)
        Assert.Equal("CalcWidthSum: Calculates the sum of all widths for each .pos file", form.Text)
        Assert.Contains(".pos file", form.Controls("txtInfo").Text)
    End Sub

    <Fact>
    Public Sub ResizeLaysTheControlsOutAgain()
        Using form As New CalcWidthSum.frmCalcOuterWidth
            ' Setting Size triggers the layout; txtMsg sits 220 above the bottom with a 30 right
            ' margin, and txtInfo fills the width less 30, down to 40 above txtMsg.
            form.Size = New Drawing.Size(1000, 760)
            Dim txtMsg = form.Controls("txtMsg"), txtInfo = form.Controls("txtInfo")
            Assert.Equal(760 - 220, txtMsg.Top)
            Assert.Equal(1000 - txtMsg.Width - 30, txtMsg.Left)
            Assert.Equal(form.Controls("rdComma").Bottom, form.Controls("btnStart").Bottom)
            Assert.Equal(1000 - 30, txtInfo.Width)
            Assert.Equal(txtMsg.Top - 40, txtInfo.Height)
        End Using
    End Sub
End Class
