Option Strict Off
Option Explicit On
''' <summary>
''' Parses a .pos file into coords; calcWidths then fills Rwidth, lbl and lateWoodProportion from
''' index 1 and counts zero widths in zeroValues.
''' </summary>
Public Class dotPosDendroReader

    Public dated As Boolean = False
    Public yearDated As Integer = 0

    ' The coord structure in the coords-array contains (after loading the
    ' file) the coordinate-pairs for all the points in a series of
    ' measured point-pairs across the rings.
    ' The measured length is the x2,y2 to x1,y1 traverse, unless dblPoint is set
    ' to "true" in the actual cell of the coords-array.
    ' mScale is used to convert the screen values in the .pos file to the
    ' size in the image.

    Dim coords() As coord 'the information in the .pos file gets loaded into this array
    Dim nextFreePoint As Integer
    Dim zerolineReady As Integer ' #ZERO copies still to be returned by readCoordLineWithZeroExpand

    Private Structure coord
        Dim dblPoint As Boolean      ' line from x1,y1 to real x2,y2 used, if set to true
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim lbl As String
        Dim seasonWoodPoint As Boolean
        Dim blueChannel As Single

        Dim gapInfo As String
        'gapInfo is filled with points in the form xxx.xx,yyy.yy/ for each point
        'that accompanies a #%gap...% tag.
    End Structure

    Dim origData() As origDataT ' the original data in the .pos file may not fit the
    ' coords array so this array holds the raw information read in a 1-1 way from the
    ' data file.
    Public Structure origDataT
        Dim origDataTxt As String
        Dim coordIx As Integer
        Dim ringNumber As Integer
        Dim updateFlag As Boolean
        Dim isZeroRing As Boolean
        Dim blueChannel As Single ' if contains a #B# value for this point pair
    End Structure

    Public origDatas As Integer
    '
    Dim mScale As Single
    Public lateWoodAvailable As Boolean          '
    '
    Dim lateWoodProportion() As Single
    Public Rwidth() As Single             ' index from 1 holding the calculated ampltudes in a series
    Public rings As Integer
    Public lbl() As String
    Dim lblInit As Boolean
    Public zeroValues As Integer  ' number of zero width values in data series
    '


    Private Function saveCoord(ByVal dblPoint As Boolean, _
                               ByVal x1 As Single, _
                               ByVal y1 As Single, _
                               ByVal x2 As Single, _
                               ByVal y2 As Single, _
                               ByVal isSeasonWoodPoint As Boolean, _
                               ByVal blueChannel As Single, _
                               ByVal lbl As String) As Integer
        ' A Static local in an instance method is kept per instance, so the array is created once
        ' and survives clearCoordInfo, which rewinds nextFreePoint.
        Static COORDSArrayInitialized As Boolean
        Dim returnValue As Integer
        Dim lastSV As Integer
        Dim ix As Integer
        On Error GoTo errHand
        If Not COORDSArrayInitialized Then
            ' 100 * 1.5 gives upper bound 150; slot 0 is never used because points start at index
            ' 1.
            ReDim coords(100 * 1.5)
            COORDSArrayInitialized = True
            nextFreePoint = 1
        Else
            lastSV = UBound(coords, 1)
            If nextFreePoint > lastSV Then
                ReDim Preserve coords(lastSV + 100) ' ook dan grote stappen van 100
            End If
        End If
        ix = nextFreePoint
        coords(ix).dblPoint = dblPoint
        ' Coordinates are divided by the mScale in effect when the point is loaded; a later scale
        ' line only corrects the last point through updLastCoord.
        coords(ix).x1 = x1 / mScale
        coords(ix).y1 = y1 / mScale
        coords(ix).x2 = x2 / mScale
        coords(ix).y2 = y2 / mScale
        coords(ix).blueChannel = blueChannel
        coords(ix).lbl = lbl
        coords(ix).gapInfo = ""
        coords(ix).seasonWoodPoint = isSeasonWoodPoint
        ' One latewood point switches calcWidths to latewood mode for the whole series.
        If isSeasonWoodPoint Then lateWoodAvailable = True
        returnValue = nextFreePoint
        nextFreePoint = nextFreePoint + 1
' On error returnValue is still 0, which the reader treats as a failed line and stops.
errHand:
        saveCoord = returnValue
    End Function

    '----------------------------------------------------------------------------
    Public Function pwdRead_dotPos(ByVal Filename As String, ByRef cancelled As Boolean) As Boolean
        ' Reads a CDendro .pos file into the coords-arrays
        Dim dp As Integer
        Dim coordTxt As String
        Dim defaultPresent As Boolean
        Dim filno As Integer
        Dim curveDataCommand As String
        Dim coordIx As Integer
        Dim lineCount As Integer
        Dim hashParts(9) As String  'max 10 hash-tagged fields in one row
        Dim zoomScale As Single
        Dim yearfound As Integer
        On Error GoTo errHand
        Dim lines As Integer
        Dim i As Integer
        Dim lastCoord As Integer
        Dim leftover As String
        Dim z_readRing As Boolean
        Dim isZeroRing As Boolean
        Dim origDataLine As String
        Dim valuePresent As Boolean
        Dim origLine As String
        Dim SeasonWood As Boolean
        cancelled = False
        dated = False
        '
        Dim x1 As String
        Dim xSeasonWood As Boolean   ' SeasonWoodStuff
        Dim blueChannel As Single
        origLine = ""

        clearCoordInfo() ' new info in the CoordInfo array follows
        ' The zero-expansion state persists, so it is reset before each pass over the file.
        readCoordLineWithZeroExpand(0, True, "", isZeroRing)

        filno = FreeFile()
        lines = 0
        FileOpen(filno, Filename, OpenMode.Input)
        ' This pass only counts lines, #ZERO copies included, and checks the first line.
        Do While Not (EOF(filno)) Or zerolineReady > 0
            origDataLine = readCoordLineWithZeroExpand(filno, False, origLine, isZeroRing)
            lines = lines + 1
            If lines = 1 Then 'checking first file line a likely CooRecorder 6.0 file type
                i = 1
                If Not getword(origDataLine, i) = "#DENDRO" Then
                    If MsgBox("WARNING: " & Filename & vbCrLf & _
                        " does not look as a CooRecorder DENDRO compatible file!", _
                        vbOKCancel) = vbCancel Then
                        cancelled = True
                        FileClose(filno)
                        Return False
                    End If
                End If
            End If
        Loop

        FileClose(filno)
        ' Because the count includes #ZERO copies, origData(1..lines) can hold every entry of the
        ' second pass.
        ReDim origData(lines) ' in worst case it is a 1-1 copy
        origDatas = 0 ' signalling "empty" array

        FileOpen(filno, Filename, OpenMode.Input)
        lineCount = 0
        ' Starts at -1 so the first ring-start point gets ring number 0; latewood points keep the
        ' number of the ring before them.
        dp = -1
        readCoordLineWithZeroExpand(0, True, "", isZeroRing)
        curveDataCommand = "#TYPE CURVEDATA"
        Do While Not EOF(filno) Or zerolineReady > 0
            ' coordIx carries the index of the most recently loaded point across lines, so a
            ' following D-prefixed #%gap line attaches its point to that ring; clearing lastCoord
            ' lets lines that load nothing leave coordIx unchanged.
            If lastCoord > 0 Then coordIx = lastCoord
            lastCoord = 0
            origDataLine = readCoordLineWithZeroExpand( _
                          filno, False, origLine, isZeroRing)

            lineCount = lineCount + 1

            defaultPresent = False
            origDataLine = RTrim(origDataLine)
            valuePresent = True
            If origDataLine = "" Then
                ' the line contains just spaces
                valuePresent = False
            Else

                ' read the line into an array with hash-tagged info from
                ' the original data file.

                If pickScale(origDataLine, zoomScale) Then
                    setScale(zoomScale)
                    ' Scale lines skip point parsing but, with valuePresent still true, are still
                    ' recorded in origData; DATED lines are not.
                    defaultPresent = True
                ElseIf dateYearInString(origDataLine, yearfound) Then
                    dated = True
                    yearDated = yearfound
                    'example this is "100" in DATED 200/200/1999 RW=100.25 #B#255*"
                    valuePresent = False
                    defaultPresent = True
                End If

                ' Case-insensitive prefix test; a CURVEDATA line aborts the whole read with False.
                If UCase(Mid(origDataLine, 1, curveDataCommand.Length)) = curveDataCommand Then
                    MsgBox(Filename & " is a Curvdata file and not a CDendro .pos file!")
                    FileClose(filno)
                    Return False
                End If

                If defaultPresent Then
                    GoTo loopNextLine
                End If

                If Mid(origDataLine, 1, 1) = "#" Then  ' comment or command line
                    '#DENDRO - version 3.3(lateWood)
                    '#C PICXNO=68 Ampl1/2=3.5,23.2108 pixels
                    '#SEASONWOOD
                    '#SEASONWOOD
                    '#ENDDENDRO
                    ' this is a command line
                    i = 1
                    hashParts(1) = UCase(getword(origDataLine, i))
                    If hashParts(1) = "#DENDRO" Then
                        valuePresent = False
                    ElseIf hashParts(1) = "#SEASONWOOD" Then
                        SeasonWood = True
                    ElseIf hashParts(1) = "#C" Then
                        valuePresent = False
                    End If
                Else

                    i = 1
                    xSeasonWood = False
                    x1 = scanto(origDataLine, i, "#"c)
                    coordTxt = Mid(origDataLine, i)

                    ' is this a coordinate line with a possible #gapN# tag in it
                    ' that needs saving or is this just a command that needs
                    ' removing from the coordTxt
                    blueChannel = -1
                    ' When the line has no #B# value, the -1 set above is what gets stored as
                    ' blueChannel.
                    If coordTxt.Length > 1 Then
                        leftover = ""
                        If removeBlueValue(coordTxt, blueChannel, leftover) Then
                            coordTxt = leftover
                        End If
                        If removeSeasonwoodTag(coordTxt, leftover) Then
                            xSeasonWood = True
                            coordTxt = leftover
                            ' A D-prefixed point marked #W# is loaded as a latewood point instead
                            ' of being skipped as a gap line.
                            If Mid(x1, 1, 1) = "D" Then
                                x1 = Mid(x1, 2)
                            End If
                        Else
                            ' the coord line information may have reference to a gap
                            ' within the first point (the one that has the
                            ' D in front of its X-value)
                            If coordTxt.StartsWith("#%gap") And x1.StartsWith("D") Then
                                saveGapInfoInCoordStructure(coordIx, Mid(x1, 2))
                            End If
                        End If
                    End If

                    ' get the 'source' point:
                    If Mid(x1, 1, 1) = "D" Then
                        GoTo loopNextLine
                    End If

                    If aNumber(x1) Then

                        ' A set z_readRing means the previous loaded point started a ring, so this
                        ' one is its latewood point and does not advance dp.
                        If z_readRing Then
                            xSeasonWood = True
                        End If

                        lastCoord = loadCoordLine( _
                                        x1, xSeasonWood, _
                                        blueChannel, coordTxt)
                        If lastCoord = 0 Then
                            MsgBox("Could not load line number: " & lineCount & vbCrLf & origDataLine)
                            Exit Do
                        End If

                        ' add one to the ring index if this line is not a seasonwood point
                        If Not xSeasonWood Then
                            dp += 1
                        End If

                        ' Once #SEASONWOOD has been read, the flag flips after every loaded point,
                        ' so points alternate between ring start and latewood point; the flip also
                        ' happens for points marked with #W#.
                        If SeasonWood Then
                            z_readRing = Not (z_readRing)
                        End If
                    End If
                End If

            End If

loopNextLine:
            If valuePresent Then
                origDatas = origDatas + 1
                With origData(origDatas)
                    ' Holds the raw file line, or "" for a #ZERO copy.
                    .origDataTxt = origLine
                    .ringNumber = dp
                    .isZeroRing = isZeroRing
                End With
            End If
        Loop


        FileClose(filno)
        calcWidths()
        Return True
' Any runtime error closes the file and returns False.
errHand:
        FileClose(filno)
        MsgBox("Error in pwdRead_dotPos, filename= " & Filename & " " & Err.Description)
        Exit Function
    End Function

    Private Function readCoordLineWithZeroExpand(ByVal filNo As Integer, _
            ByVal reset As Boolean, _
            ByRef origLine As String, _
            ByRef isZeroRing As Boolean _
            ) As String
        ' check in data source-file if a #ZERO request is present.

        ' the value read once (after spotting the #ZERO request) is
        ' returned multiple times by this function.

        ' the returned text will hold the coordinate text with
        ' #Ins.zero:x inserted behind it.

        ' origLine will be set to "" in the case of a zeroLine pair being read
        ' and multiple zeroline copies being returned

        Static zeroCommand As String = ""
        Dim x As String
        Dim instring As String
        Dim firstWord As String
        Dim nextWord As String
        Dim zeroTag As String
        Dim ix As Integer
        Dim word As String
        Dim multiply As Integer

        If reset Then
            zerolineReady = 0
            readCoordLineWithZeroExpand = ""
            Exit Function
        End If
        isZeroRing = False

        ' Each pending #ZERO copy is returned without reading the file, with origLine emptied and
        ' isZeroRing set.
        If zerolineReady > 0 Then
            zerolineReady -= 1
            origLine = ""
            isZeroRing = True
            readCoordLineWithZeroExpand = zeroCommand
            Exit Function
        End If
        '
        ' read a line from the source file
        '
        If Not EOF(filNo) Then ' there are lines to read still ...
            Dim origLineText As String
            origLineText = LineInput(filNo) ' read another line from orig pos file
            origLine = origLineText
            instring = LTrim(origLineText)
            If Not (isDigit(instring)) Then ' not a digit that is first on the line,
                ' -> no zero expand doing -> just return the original textline
                readCoordLineWithZeroExpand = origLineText
                Exit Function
            End If
            ' got digit at start of line, spot first "#" reference
            ix = 1
            x = scanto(origLineText, ix, "#"c)
            ix += 1
            word = UCase(getword(origLineText, ix)) ' get hash-marker
            If Not Mid(word, 1, 4) = "ZERO" Then
                ' no Zero command reference
                readCoordLineWithZeroExpand = origLineText
                Exit Function
            End If
            multiply = 1 ' default to 1 line
            ' "#ZERO" alone means one copy; "#ZEROn" needs only digits after ZERO, otherwise the
            ' line passes through unchanged.
            If word.Length > 4 Then
                ' some extra characters might be a number of lines to insert!
                instring = Mid(word, 5)
                If Not isDigits(instring) Then
                    ' no digit -> no zerline multiply syntax
                    readCoordLineWithZeroExpand = origLineText
                    Exit Function
                End If
                multiply = CInt(Mid(word, 5))
            End If
            zeroTag = " #Ins.zero:" & multiply.ToString & " " & LTrim(Mid(origLineText, ix))
            ix = 1
            firstWord = getword(x, ix)
            nextWord = getword(x, ix)
            If Not aNumber(firstWord) Then
                ' not the first value a number
                readCoordLineWithZeroExpand = origLineText
                Exit Function
            End If
            If Not nextWord = "" Then
                ' both numbers present -> check if the numbers are
                If Not aNumber(nextWord) Then
                    ' not the first value 2 numbers
                    readCoordLineWithZeroExpand = origLineText
                    Exit Function
                End If
            End If
            ' assigning first value.  going into "clone mode" for the remainder
            ' of ZERO-values
            zerolineReady = multiply
            ' The copy holds the line's second point, or its only point, so it lies exactly where
            ' that line's ring starts and gives a zero distance in calcWidths. "#ZERO2" yields the
            ' original line plus two copies.
            zeroCommand = If(nextWord = "", firstWord, nextWord)
            readCoordLineWithZeroExpand = x & zeroTag
            Exit Function
        End If
        readCoordLineWithZeroExpand = ""
    End Function

    Public Function calcWidths() As Boolean
        'calculates the ampltude in all series of the coords-arrays
        Dim Cline As Integer
        Dim ccLine As Integer
        Dim refLine As Integer
        Dim br As Integer
        Dim lastPrevLine As Integer
        Dim deltaX As Single
        Dim deltaY As Single
        Dim sumHalfX As Single
        Dim sumHalfY As Single
        Dim rWidthGap As Single
        Dim rWidthI As Single
        Dim rWidthEarW As Single
        Dim rightGap As Single
        Dim leftGap As Single
        Dim rWidthII As Single
        Dim wholeRwidth As Single

        On Error GoTo errHand
        zeroValues = 0 ' reset value as per now

        Dim lastLine As Integer
        lastLine = nextFreePoint - 1
        Dim ix As Integer
        If lateWoodAvailable Then
            ' nullstill rings
            rings = 0
            ' get lastLine
            ix = lastLine
            ' Trailing latewood points are dropped; the last ring-start point only closes the
            ' previous ring and gets no width of its own. Both loops stop at index 1.
            Do While ix > 1 And coords(ix).seasonWoodPoint
                ix -= 1
            Loop
            lastLine = ix
            ' get prevlastline
            ix -= 1
            Do While ix > 1 And coords(ix).seasonWoodPoint
                ix -= 1
            Loop
            lastPrevLine = ix

            ' traverse for rings on non seasonwoodpoints
            For Cline = 1 To lastPrevLine
                If Not coords(Cline).seasonWoodPoint Then
                    rings += 1
                End If
            Next Cline
        Else
            ' prepare for single line mode
            lastPrevLine = lastLine - 1
            ' Single mode: every point but the last starts a ring, so 5 points give 4 rings.
            rings = lastPrevLine
        End If

        ' With fewer than two points there is nothing to measure; the function returns False and
        ' leaves Rwidth, lbl and lateWoodProportion as they were.
        If lastPrevLine < 1 Then
            Exit Function
        End If

        ReDim Rwidth(rings)
        If lateWoodAvailable Then
            ReDim lateWoodProportion(rings)
        End If
        ReDim lbl(rings)
        lblInit = True

        br = 0
        For Cline = 1 To lastPrevLine

            ' For Each coord {x1,y1)-(x2,y2) line use the (x1,y1) point of the
            ' next non-seasonwood line as the reference point.

            If Not coords(Cline).seasonWoodPoint Then
                br = br + 1
                If coords(Cline).dblPoint Then
                    sumHalfX = coords(Cline).x2
                    sumHalfY = coords(Cline).y2
                Else
                    sumHalfX = coords(Cline).x1
                    sumHalfY = coords(Cline).y1
                End If
                ' The label is the tag text left on the ring-start line; a latewood point's label
                ' is appended after a space.
                lbl(br) = coords(Cline).lbl
                ' go to closest reference point
                For ccLine = Cline + 1 To lastLine
                    If Not coords(ccLine).seasonWoodPoint Then
                        refLine = ccLine
                        Exit For
                    End If
                Next ccLine
                ' calculate the distance,r values
                deltaX = sumHalfX - coords(refLine).x1
                deltaY = sumHalfY - coords(refLine).y1
                rWidthI = Math.Sqrt(deltaX * deltaX + deltaY * deltaY)
                rWidthEarW = 0 'default, can happen in single mode at pith center
                ' Or evaluates both operands, but Cline + 1 stays within lastLine because Cline <=
                ' lastPrevLine < lastLine.
                If Not lateWoodAvailable Or Not coords(Cline + 1).seasonWoodPoint Then
                    ' single line mode
                    rWidthEarW = fetchGap(Cline, coords(refLine).x1, coords(refLine).y1)

                Else
                    ' double line mode
                    deltaX = sumHalfX - coords(Cline + 1).x1
                    deltaY = sumHalfY - coords(Cline + 1).y1

                    rightGap = fetchGap(Cline, coords(Cline + 1).x1, coords(Cline + 1).y1)
                    ' First segment: ring start to the latewood point, less the gaps stored on the
                    ' ring-start point, clipped at 0.
                    rWidthGap = Math.Max(0, Math.Sqrt(deltaX * deltaX + deltaY * deltaY) - rightGap)

                    If coords(Cline + 1).dblPoint Then
                        deltaX = coords(Cline + 1).x2 - coords(refLine).x1
                        deltaY = coords(Cline + 1).y2 - coords(refLine).y1

                    Else
                        deltaX = coords(Cline + 1).x1 - coords(refLine).x1
                        deltaY = coords(Cline + 1).y1 - coords(refLine).y1

                    End If

                    ' Gaps stored on the latewood point are measured toward the reference point.
                    leftGap = fetchGap(Cline + 1, coords(refLine).x1, coords(refLine).y1)
                    rWidthEarW = rightGap + leftGap
                    rWidthII = Math.Max(0, Math.Sqrt(deltaX * deltaX + deltaY * deltaY) - leftGap)
                    wholeRwidth = rWidthGap + rWidthII
                    ' Share of the first segment in both; segments of 3 and 1 give 0.75. A total
                    ' of 0 leaves the value at 0 from the ReDim.
                    If wholeRwidth > 0 Then
                        lateWoodProportion(br) = rWidthGap / wholeRwidth
                    End If
                    If Not coords(Cline + 1).lbl = "" Then lbl(br) &= " "
                    lbl(br) &= coords(Cline + 1).lbl
                End If
                ' Width is the straight distance from ring start to reference, not the sum of the
                ' two segments, so a latewood point off the line does not lengthen the ring. Gaps
                ' are subtracted and a negative result becomes 0, which also counts as a zero
                ' ring.
                Rwidth(br) = Math.Max(0, rWidthI - rWidthEarW)
                ' General note: zero width ring values stay zero here.
                If Rwidth(br) = 0 Then
                    zeroValues = zeroValues + 1
                End If
            End If
        Next Cline
        ' br counts the same non-latewood points up to lastPrevLine as rings did above.
        rings = br ' store the number of rings in the basepart of a series
        calcWidths = True
        Exit Function
errHand:
        MsgBox(Err.Description)
        Exit Function
    End Function

    Public Sub clearCoordInfo()
        nextFreePoint = 1
        lateWoodAvailable = False
    End Sub

    Public Function pickScale(ByRef ftxt As String, ByRef dScale As Single) As Boolean
        ' checks if the ftxt contains a scale calibration
        Dim txtlen As Integer
        Dim i As Integer
        ' this routine expects the string to start with a scale
        ' factor indication and possibly a decimal point and decimals with a
        ' dot as decimal point
        On Error GoTo errHand
        Dim sword As String
        sword = Trim(ftxt)
        Dim word5 As String
        word5 = UCase(Mid(sword, 1, 5))

        If word5 = "SCALE" Or word5 = "SKALA" Then
            txtlen = Len(sword) ' find first number in scale -command
            For i = 1 To txtlen
                If isDigit(Mid(sword, i, 1)) Then Exit For
            Next i
            ' A digit must follow the SCALE or SKALA word; CVal parses from that digit on. Without
            ' one the result is False and dScale keeps its value.
            If i <= txtlen AndAlso isDigit(Mid(sword, i, 1)) Then ' it is a good scale command if a digit is found
                dScale = CVal(Mid(sword, i))
                pickScale = True
            End If
        End If
errHand:
    End Function

    Public Sub setScale(ByRef sscale As Single)

        ' updLastCoord reads the old mScale, so it has to run before mScale is overwritten.
        updLastCoord(sscale)
        mScale = sscale
    End Sub

    Public Function dateYearInString(ByVal ftxt As String, ByRef yearFound As Integer) As Boolean
        ' this routine expects the string to start with "DATED" or "#C DATED"
        Dim txtlen As Integer
        Dim i As Integer
        Dim k As Integer
        Dim firstWord As String
        Dim secondWord As String
        Dim thirdWord As String
        On Error GoTo errHand
        Dim sword As String
        sword = Trim(ftxt)
        txtlen = Len(sword)
        k = 1
        firstWord = UCase(getword(ftxt, k))
        secondWord = UCase(getword(ftxt, k))
        thirdWord = UCase(getword(ftxt, k))
        If UCase(Mid(sword, 1, 5)) = "DATED" Or _
            (firstWord = "#C" And _
            secondWord = "DATED" And _
            Len(thirdWord) > 0) Then
            ' look for a number not preceded with letter or digit,
            ' #DATED 999 #B#255*...

            If UCase(Mid(sword, 1, 5)) = "DATED" Then
                For i = 6 To txtlen
                    If isDigit(Mid(sword, i, 1)) Or Mid(sword, i, 1) = "-" Then
                        k = i
                        Dim yearword As String
                        yearword = getword(sword, k)
                        yearFound = CInt(CVal(yearword))
                        Return True
                    End If
                Next i
            Else
                yearFound = CInt(CVal(thirdWord))
                Return True
            End If

        End If
errHand:
    End Function
    Public Function removeBlueValue(ByVal txt As String, _
                                    ByRef blueChannel As Single, _
                                    ByRef leftover As String) As Boolean
        'returns false if no #B# tag with a number is present
        'otherwise returns true, the blue value in blueChannel and
        'the remaining text in leftover.
        leftover = Trim(txt)
        Dim ix As Integer
        Dim blueSt As String
        ix = InStr(txt, "#B#")
        If ix > 0 Then
            Dim valueEnd As Integer
            valueEnd = ix + 3
            blueSt = scanto(txt, valueEnd, "#"c)
            'valueEnd is set to "#" position or end-of-string index
            If aNumber(blueSt) Then
                ' Without a numeric value after #B# the result is False and blueChannel keeps the
                ' caller's value.
                blueChannel = CValSng(blueSt)
                Dim first, last As String
                first = ""
                If ix > 1 Then
                    first = Mid(txt, 1, ix - 1)
                End If
                last = Mid(txt, valueEnd + 1)
                ' A remainder shorter than two characters after the value is dropped.
                If last.Length < 2 Then last = ""
                leftover = first & last
                Return True
            End If
        End If
    End Function
    Public Function removeSeasonwoodTag(ByVal txt As String, _
                                     ByRef leftover As String) As Boolean
        'returns false if no Seasonwood tag present
        'otherwise returns true and the text after the #W# tag
        'in leftover.
        leftover = Trim(txt)
        Dim ix As Integer
        ix = InStr(leftover, "#W#")
        If ix > 0 Then
            ' leftover keeps only the text after #W#; text before the tag is discarded.
            leftover = Mid(leftover, ix + 3)
            Return True
        End If
    End Function

    Private Sub saveGapInfoInCoordStructure(ByVal coordIx As Integer, _
        ByVal coordTxt As String)
        ' a #%gapN...# information - if-present,that accompanies the coordinate
        ' point, holds important information that is parsed and used for adjusting
        ' the calculated widths, avoiding measuring across narrow gaps.
        If Not coordIx <= 0 Then
            coords(coordIx).gapInfo &= coordTxt & "/"
        End If
    End Sub

    Private Function loadCoordLine( _
        ByVal data As String, _
        ByVal isSeasonWood As Boolean, _
        ByVal blueChannel As Single, _
        ByVal Comment As String) As Integer
        ' Supports loading of lines in the original data file that have only
        ' one coordinate value pair on one line or two coord-lines.

        Dim ix As Integer
        Dim wrd1 As String
        Dim wrd2 As String
        On Error GoTo dangerZone
        ix = 1

        ' Returns 0 for an empty string or on error; the caller treats 0 as a failed line.
        If Len(data) > 0 Then
            wrd1 = getword(data, ix)
            wrd2 = getword(data, ix)
            loadCoordLine = newCoordData(wrd1, wrd2, _
                    isSeasonWood, blueChannel, Comment)
        End If
        Exit Function
dangerZone:
        Exit Function
    End Function

    Private Function newCoordData( _
        ByVal wrd1 As String, _
        ByVal wrd2 As String, _
        ByVal seasonWoodPoint As Boolean, _
        ByVal blueChannel As Single, _
        ByVal lbl As String) As Integer
        ' Saves a new point-coordinate in the coords array for
        ' later use when calculating distances across the rings
        Dim dblPoint As Boolean       ' line from x1,y1 to real x2,y2 used
        Dim XS As String
        Dim ix As Integer
        Dim Y1 As String
        Dim X2 As String
        Dim y2 As String

        Dim xsv As Single
        Dim ysv As Single
        Dim x2sv As Single
        Dim y2sv As Single

        On Error GoTo errHand
        xsv = 0
        ysv = 0
        x2sv = 0
        y2sv = 0
        dblPoint = False

        ix = 1               ' Init array index I = 1
        XS = scanto(wrd1, ix, ","c)

        If Len(XS) > 0 Then
            xsv = CValSng(XS)
        End If
        Y1 = Mid(wrd1, ix)

        If Mid(Y1, 1, 1) = "," Then Y1 = Mid(Y1, 2)
        If Len(Y1) > 0 Then
            ysv = CValSng(Y1)
        End If

        ' A numeric second word makes this a point pair, and the ring then starts from the second
        ' point. Missing fields stay 0.
        If aNumber(wrd2) Then
            dblPoint = True
            ix = 1           ' set begin for reading points in word 2
            X2 = scanto(wrd2, ix, ","c)
            If Len(X2) > 0 Then
                x2sv = CValSng(X2)
            End If
            y2 = Mid(wrd2, ix)
            If Mid(y2, 1, 1) = "," Then y2 = Mid(y2, 2)
            If Len(y2) > 0 Then
                y2sv = CValSng(y2)
            End If
        End If

        newCoordData = _
            saveCoord( _
            dblPoint, _
            xsv, _
            ysv, _
            x2sv, _
            y2sv, _
            seasonWoodPoint, _
            blueChannel, _
            lbl)
        Exit Function
errHand:
        MsgBox("Bad data: " & wrd1 & " " & wrd2)
        Exit Function
    End Function

    Private Function fetchGap(ByVal coordIx As Integer, _
            ByVal endCoord_X As Single, _
            ByVal endCoord_Y As Single) As Single
        ' will try to find gap information for a ring if feasible and return it
        ' in the form of the additional amount of rwidth that the gap represents

        Dim gapIndent As String
        Dim deltaX As Single
        Dim deltaY As Single
        Dim gapBeginX As Single
        Dim gapBeginY As Single
        Dim gapEndX As Single
        Dim gapEndY As Single
        gapIndent = coords(coordIx).gapInfo
        ' look for possible gap indication in coords(coordIx).gapInfo
        ' Syntax of the point list is: firstCoordTxt/secondCoordTxt/...
        Dim segmentText As String
        Dim gapSegmentLength As Single
        Dim gapSW_length As Single
        If Not gapIndent = "" Then
            ' gap definitions present
            Dim ixScan As Integer
            ixScan = 1 ' prepare array index for scanto function
            gapSW_length = 0
            While ixScan < gapIndent.Length
                ' find next point in gapInfo until end-of-string-record is found
                segmentText = scanto(gapIndent, ixScan, "/"c) ' go forth to next "/" segment-indenter
                ixScan += 1
                If pickUpGapPoint(segmentText, gapEndX, gapEndY) Then
                    ' a proper gap-flank point was found
                    segmentText = scanto(gapIndent, ixScan, "/"c)
                    ixScan += 1
                    If Not pickUpGapPoint(segmentText, gapBeginX, gapBeginY) Then
                        gapBeginX = endCoord_X
                        gapBeginY = endCoord_Y
                    End If
                    ' calculate length of this gap-pair
                    deltaX = gapBeginX - gapEndX
                    deltaY = gapBeginY - gapEndY
                    gapSegmentLength = Math.Sqrt(deltaX * deltaX + deltaY * deltaY)
                    gapSW_length = gapSW_length + gapSegmentLength  ' total gap length
                End If
            End While
            ' Sum over all pairs; calcWidths subtracts it from the ring width.
            Return gapSW_length ' cumulative ammount of gaplength for gap in ring.
            ' is deducted from the Rwidth-value
        End If
        Return 0 'no gap
    End Function

    Private Function pickUpGapPoint(ByVal txt As String, _
        ByRef x As Single, _
        ByRef y As Single) As Boolean
        ' pick up a point in txt like 125.5536,75.88233
        ' should contain digits comma digits
        If Trim(txt) = "" Then
            Return False ' no operation done
        End If
        Dim ixScan As Integer
        ixScan = 1
        Dim xFld As String
        Dim yFld As String
        xFld = scanto(txt, ixScan, ","c)
        ' yFld starts after the comma; x and y are written only when both fields are numbers, and
        ' are divided by mScale like the points in coords.
        yFld = Mid(txt, ixScan + 1)
        If isIntOrFloat(xFld) And isIntOrFloat(yFld) Then
            x = CValSng(xFld) / mScale
            y = CValSng(yFld) / mScale
            pickUpGapPoint = True
        End If
    End Function

    ''' <summary>
    ''' Re-expresses the last stored point's second coordinate in the new scale, so it must run
    ''' while mScale still holds the old one. Example: raw 200 at scale 2 is stored as 100, and 100
    ''' * 2 / 4 = 50 = 200 / 4 under scale 4. The first coordinate and single points are left as
    ''' stored.
    ''' </summary>
    Private Sub updLastCoord(ByRef newScale As Single)
        ' must check if the nextFree point is beyond 1 for the last line, scaled
        If nextFreePoint > 1 Then
            Dim rix As Integer
            rix = nextFreePoint - 1
            If coords(rix).dblPoint Then

                coords(rix).x2 = coords(rix).x2 * mScale / newScale

                coords(rix).y2 = coords(rix).y2 * mScale / newScale
            End If
        End If
    End Sub
End Class
