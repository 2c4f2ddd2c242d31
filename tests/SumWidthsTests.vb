''' <summary>
''' Writes a one-file .pos folder, checks getSumOfWidths gives 1.5 + 1.5 = 3.0, then sets the form's
''' private file list by reflection and checks that createShortfilenames reduces the path to
''' "ringA".
''' </summary>
Public Class SumWidthsTests

    <Fact>
    Public Sub EachFileGetsItsNameAndTheSumOfItsWidths()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "tmp.qz58")).FullName
        Dim ringA = Path.Combine(folder, "ringA.pos")
        File.WriteAllText(ringA, "#DENDRO" & vbLf & "SCALE 100" & vbLf & "100,0" & vbLf & "250,0" & vbLf & "400,0" & vbLf)
        Using form As New CalcWidthSum.frmCalcOuterWidth
            Assert.Equal(3.0, form.getSumOfWidths(ringA), 5)
            Const flags = BindingFlags.NonPublic Or BindingFlags.Instance
            Dim formType = GetType(CalcWidthSum.frmCalcOuterWidth)
            ' Slot 0 stays Nothing because the arrays are used from index 1.
            formType.GetField("filename", flags).SetValue(form, New String() {Nothing, ringA})
            ' The count 1 matches the one filled slot, so only ringA is shortened.
            formType.GetField("fileNames", flags).SetValue(form, 1)
            formType.GetMethod("createShortfilenames", flags).Invoke(form, Nothing)
            Assert.Equal("ringA", CType(formType.GetField("shortFilename", flags).GetValue(form), String())(1))
        End Using
    End Sub
End Class
