''' <summary>
''' Checks how dotPosDendroReader turns the point lines of a .pos file into ring widths, labels and
''' flags. Each case writes its lines to a temp file under a "#DENDRO" header, loads it through the
''' shared Read helper, and compares rings, Rwidth and the flags with hand-worked values. The cases
''' cover scale changes, point pairs, latewood, zero tags, gap points, label prefixes, dating and a
''' file with too few points. One case reuses a reader across files to show that state from an
''' earlier file does not carry over.
''' </summary>
Public Class PosReaderTests

    Private Shared Function Read(ParamArray lines() As String) As CalcWidthSum.dotPosDendroReader
        ' A fresh reader for each call, so no state carries over from another test.
        Return Read(New CalcWidthSum.dotPosDendroReader, lines)
    End Function

    ''' <summary>
    ''' Taking a reader lets a test load several files into the same instance.
    ''' </summary>
    Private Shared Function Read(reader As CalcWidthSum.dotPosDendroReader, ParamArray lines() As String) As CalcWidthSum.dotPosDendroReader
        Dim file = Path.GetTempFileName()
        ' Lines are joined with LF, and a final LF ends the last line too.
        IO.File.WriteAllText(file, "#DENDRO" & vbLf & String.Join(vbLf, lines) & vbLf)
        Assert.True(reader.pwdRead_dotPos(file, False))
        IO.File.Delete(file)
        Return reader
    End Function

    Private Shared Sub AssertWidths(reader As CalcWidthSum.dotPosDendroReader, ParamArray widths() As Double)
        ' Rwidth is 1-based, so expected value i-1 goes with ring i; the 4 below means equality to
        ' four decimal places.
        Assert.Equal(widths.Length, reader.rings)
        For i = 1 To widths.Length
            Assert.Equal(widths(i - 1), reader.Rwidth(i), 4)
        Next
    End Sub

    <Fact>
    Public Sub SinglePointsAreDividedByTheScaleInForceAndALaterScaleRescalesTheLastPair()
        ' At SCALE 100, 100→250 and 250→400 are each 150/100 = 1.5, so three points give two
        ' rings.
        Dim reader = Read("SCALE 100", "100,0", "250,0", "400,0")
        AssertWidths(reader, 1.5, 1.5)
        Assert.Equal(0, reader.zeroValues)
        Assert.False(reader.dated)
        ' 200,0 and 300,0 load under SCALE 100; SCALE 200 re-expresses the pair's second point as 1.5.
        AssertWidths(Read("SCALE 100", "100,0", "200,0 300,0", "SCALE 200", "800,0"), 1.0, 2.5)
    End Sub

    <Fact>
    Public Sub APointPairStartsTheNextRingFromItsSecondPoint()
        ' Ring 1 is 100→250 = 1.5; ring 2 starts at the pair's 300, so 300→400 = 1.0.
        AssertWidths(Read("SCALE 100", "100,0", "250,0  300,0", "400,0"), 1.5, 1.0)
    End Sub

    <Fact>
    Public Sub LatewoodPointsAreNotRingsButMeasureWithin()
        ' Under #SEASONWOOD, 200 and 350 count as latewood, so the rings are 100→300 = 2.0 and
        ' 300→500 = 2.0.
        Dim reader = Read("SCALE 100", "#SEASONWOOD", "100,0", "200,0", "300,0", "350,0", "500,0")
        Assert.True(reader.lateWoodAvailable)
        AssertWidths(reader, 2.0, 2.0)
        ' A D-prefixed point tagged #W# is loaded as latewood, not skipped.
        reader = Read("SCALE 100", "100,0", "D200,0 #W#", "300,0", "450,0")
        Assert.True(reader.lateWoodAvailable)
        AssertWidths(reader, 2.0, 1.5)
    End Sub

    <Fact>
    Public Sub ZeroTagsInsertZeroRings()
        ' #ZERO adds one 0 ring after the ring ending at 250, and zeroValues counts it; #ZERO2
        ' below adds two.
        Dim reader = Read("SCALE 100", "100,0", "250,0 #ZERO", "400,0")
        AssertWidths(reader, 1.5, 0, 1.5)
        Assert.Equal(1, reader.zeroValues)
        reader = Read("SCALE 100", "100,0", "250,0 #ZERO2", "400,0")
        AssertWidths(reader, 1.5, 0, 0, 1.5)
        Assert.Equal(2, reader.zeroValues)
        ' A #ZERO on the file's last line still gives its zero ring.
        AssertWidths(Read("SCALE 100", "100,0", "250,0 #ZERO"), 1.5, 0)
    End Sub

    <Fact>
    Public Sub GapPointsAreTakenOffTheRingTheyFollow()
        ' Ring 1: a gap from 2 to 3. Ring 2: a lone gap point pairs with the next ring's start.
        Dim reader = Read("SCALE 100", "100,0", "D200,0 #%gap", "D300,0 #%gap", "500,0", "D600,0 #%gap", "800,0")
        ' Ring 1: 100→500 = 4.0 less the 200→300 gap of 1.0 gives 3.0. Ring 2: 500→800 = 3.0 less
        ' the 600→800 gap of 2.0 gives 1.0.
        AssertWidths(reader, 3.0, 1.0)
        ' The same reader reads a next file without the first files' gaps, latewood or date.
        Read(reader, "#C DATED 1999", "SCALE 100", "100,0", "D200,0 #W#", "300,0")
        reader = Read(reader, "SCALE 100", "100,0", "500,0", "800,0")
        ' 400/100 = 4.0 and 300/100 = 3.0 show that no gap from the first file is subtracted.
        AssertWidths(reader, 4.0, 3.0)
        Assert.False(reader.lateWoodAvailable)
        Assert.False(reader.dated)
    End Sub

    <Fact>
    Public Sub BlueValuesAreTakenOutOfTheLabel()
        Dim reader = Read("SCALE 100", "100,0 #B#255#first", "250,0 #second", "400,0")
        AssertWidths(reader, 1.5, 1.5)
        ' The #B#255# prefix is cut from the label, while a plain label keeps its leading '#'.
        Assert.Equal("first", reader.lbl(1))
        Assert.Equal("#second", reader.lbl(2))
    End Sub

    <Fact>
    Public Sub DatedLinesGiveTheYear()
        Dim reader = Read("#C DATED 1999", "SCALE 100", "100,0", "250,0")
        Assert.True(reader.dated)
        Assert.Equal(1999, reader.yearDated)
        AssertWidths(reader, 1.5)
        ' A bare DATED line with a trailing RW= part is also read for its year.
        reader = Read("DATED 1850 RW=100.25", "SCALE 100", "100,0", "250,0")
        Assert.True(reader.dated)
        Assert.Equal(1850, reader.yearDated)
    End Sub

    <Fact>
    Public Sub TooFewPointsGiveNoRings()
        ' A single point closes no ring.
        Assert.Equal(0, Read("SCALE 100", "100,0").rings)
    End Sub
End Class
