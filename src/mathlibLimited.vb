Option Strict On
Option Explicit On
Module mathlibLimited

    'This a library contining functions of later use and functions that is needed for widget subroutines

    Const pi = 3.141593

    ''' <summary>
    ''' Inputs are radians. A difference above pi is folded to 2*pi minus it, so 6.2 and 0.1 come
    ''' out 0.183 apart. This holds only when both angles lie within one 2*pi span, as atanfi
    ''' results do.
    ''' </summary>
    Public Function atanfidiff(ByRef atan1 As Single, ByRef atan2 As Single) As Single
        'finds angle difference measure that measures angles 359 123 as 0.74 degree apart
        'and not as 358.26
        Dim atanfidiff1 As Single
        atanfidiff1 = Math.Abs(atan1 - atan2)
        If atanfidiff1 > pi Then atanfidiff1 = CSng(2 * pi - atanfidiff1)
        atanfidiff = atanfidiff1
    End Function

    ''' <summary>
    ''' Returns radians, not degrees, from -pi/2 up to just under 3*pi/2. Examples: (1,1) gives
    ''' pi/4, (-1,0) gives pi, (0,-1) gives -pi/2, and (0,0) gives 0.
    ''' </summary>
    Public Function atanfi(ByVal x As Single, ByVal y As Single) As Single
        'returns angle from 0 - 360 where 0 at 1,0 In cartesian sense 90 at 0,1 180 at -1,0
        Dim k As Single
        If x = 0 Then
            k = CSng(Math.Sign(y) * pi / 2)
        Else
            k = CSng(Math.Atan(y / x))
        End If
        If x < 0 Then k = CSng(pi + k)
        atanfi = k
    End Function

    Public Function lookfile(ByVal fname As String) As Boolean
        'report if file is present

        On Error GoTo L0
        lookfile = My.Computer.FileSystem.FileExists(fname)
        Exit Function

L0:
    End Function

    ''' <summary>
    ''' p is 1-based. Blanks and tabs before the word are skipped. Afterwards p is on the blank or
    ''' tab ending the word, or at Len(t)+1. Returns "" when only blanks remain or p is past the
    ''' end. Example: "ab  cd" with p = 3 returns "cd" and leaves p = 7.
    ''' </summary>
    Public Function getword(ByVal t As String, ByRef p As Integer) As String
        ' t is a text where words are separated by blanks
        ' p points in the text, ahead of a blank usually
        ' function finds next word and moves p over the blank to the beginning of
        ' the next word
        ' spaces - blanks - are fully ignored

        Dim ch As Char
        Dim count, num, p1, pStart As Integer
        getword = ""
        If Len(t) > 0 Then
            count = Len(t) - p + 1
            p1 = p

            Dim tabCh As Char = ControlChars.Tab

            Do While count > 0
                ch = charAt(t, p1)
                If ch <> " "c And ch <> tabCh Then Exit Do
                p1 = p1 + 1
                count = count - 1
            Loop

            pStart = p1
            num = count
            Do While count > 0
                ch = charAt(t, p1)
                If ch = " "c Or ch = tabCh Then
                    Exit Do
                End If
                p1 = p1 + 1
                count = count - 1
            Loop
            p = p1
            getword = Mid(t, pStart, num - count)
        End If

    End Function

    ''' <summary>
    ''' Positions are 1-based. Outside 1..Len(t) returns Chr(0), which is neither a digit nor a
    ''' blank.
    ''' </summary>
    Public Function charAt(ByVal t As String, ByVal p As Integer) As Char
        If p > 0 And p <= Len(t) Then
            charAt = t.Chars(p - 1)
        Else : charAt = Chr(0)
        End If
    End Function

    ''' <summary>
    ''' Returns the text from p up to but excluding c, untrimmed. p ends on c, or at Len(t)+1 when c
    ''' is absent. Example: "#B#12#x" from p = 4 with "#" returns "12" and sets p = 6.
    ''' </summary>
    Public Function scanto(ByVal t As String, ByRef p As Integer, ByVal c As Char) As String
        'searches from p for c and returns no-spaces between p and c
        'puts p at char c  (watch out!)
        Dim count, j As Integer
        scanto = ""
        If Len(t) > 0 Then
            count = Len(t) - p + 1
            j = p
            Do While count > 0 And charAt(t, j) <> c
                j = j + 1 : count = count - 1
            Loop
            scanto = Mid(t, p, j - p)
            p = j
        End If
    End Function

    ''' <summary>
    ''' Returns the text from rPos (raised to 1 if lower) up to the last occurrence of c and moves
    ''' rPos onto it. If c is absent, returns the rest and sets rPos = Len(t) + 1. Example: "a.b.c"
    ''' from 1 with "." returns "a.b" and sets rPos = 4.
    ''' </summary>
    Public Function scantoLastOf(ByRef t As String, ByRef rPos As Integer, ByRef c As String) As String

        'set if Pos < 1 to 1
        'and then searches from latest character char to last in t for character in stem
        ' and returns no-spaces between p and first occurence of c  from last to front
        'puts rPos at first char c  from last side
        Dim j, p, posLast As Integer
        scantoLastOf = ""

        On Error GoTo L0
        If rPos < 1 Then rPos = 1
        p = rPos
        If p <= Len(t) Then
            posLast = InStr(p, t, c)
            Do While posLast > 0               ' else there has to be at earlier occurence
                j = posLast : p = posLast + 1
                posLast = InStr(p, t, c)
            Loop
            If j = 0 Then
                scantoLastOf = Mid(t, rPos, Len(t) - rPos + 1)
                p = Len(t) + 1            'pointing beyond last char
            Else
                scantoLastOf = Mid(t, rPos, j - rPos)
                p = j
            End If
        End If
L0:
        rPos = p
    End Function

    ''' <summary>
    ''' Pads on the left only and never truncates: "7" to 3 with "0" gives "007".
    ''' </summary>
    Public Function frontFill(ByRef txt As String, ByRef n As Integer, Optional ByRef c As Char = " "c) As String
        'returns txt with frontfill with c to minimum length n of text
        On Error GoTo L0

        If n > Len(txt) Then
            Return New String(c, n - Len(txt)) & txt
        Else
            Return txt
        End If

L0:     frontFill = txt

    End Function

    Public Function isDigit(ByVal c As Char) As Boolean
        ' Char.IsDigit accepts any Unicode decimal digit, not just 0-9.
        isDigit = Char.IsDigit(c)
    End Function
    ''' <summary>
    ''' Only the first character of c is tested.
    ''' </summary>
    Public Function isDigit(ByVal c As String) As Boolean
        isDigit = Char.IsDigit(CChar(c))
    End Function

    Public Function isDigits(ByRef s As String) As Boolean
        'find out if s is consisting only of digits
        'empty string is Not reported to consist of digits
        'blanks at front end end of s are Not considered
        '                              to be part of the string s

        Dim i As Integer
        ' Blanks matter only for this emptiness check. A leading or trailing blank still gives
        ' False.
        If Trim(s) = "" Then Exit Function
        For i = 1 To Len(s)
            If Not isDigit(charAt(s, i)) Then Exit Function
        Next i

        isDigits = True

    End Function

    Public Function aNumber(ByVal t As String) As Boolean
        'report if t symbolises a negative or positive integer
        'in string format, no blancs counts on either side, '-' at outer left
        '123 is a number -000  is a number  -5 is a number  - 66  Is No
        ' - is No  9-9 is No   45-  is No   Null string is No
        aNumber = False
        If isDigit(t) Then
            aNumber = True
        ElseIf Len(t) > 1 Then
            If charAt(t, 1) = "-"c And isDigit(Mid(t, 2)) Then aNumber = True
        End If
    End Function

    Public Function anIntNumber(ByVal t As String) As Boolean
        If isDigits(t) Then Return True
        If Len(t) > 1 Then
            Return charAt(t, 1) = "-"c And isDigits(Mid(t, 2))
        End If
    End Function

    Public Function numberInFront(ByVal t As String) As Boolean
        'true when string initially has a number
        'with - or with + in front
        ' note that "-" or "+" only igives False, and so is blank start
        'but a true number "+33" gives True
        On Error GoTo L0

        If isDigit(t) Then Return True
        If Len(t) > 1 AndAlso (charAt(t, 1) = "-"c Or charAt(t, 1) = "+"c) _
             And isDigit(Mid(t, 2)) Then Return True

L0:

    End Function

    ''' <summary>
    ''' "123ab" gives "123", and "ab12" gives "".
    ''' </summary>
    Public Function getFrontDigits(ByVal s As String) As String
        Dim ix As Integer = 0
        Dim i As Integer

        For i = 1 To s.Length
            If Not isDigit(Mid(s, i)) Then Exit For
            ix += 1
        Next
        If ix > 0 Then
            Return Mid(s, 1, ix)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Allows exactly one non-digit character of any kind, and it must have a digit after it.
    ''' "12.5" and "1,5" are True; "12." and "1.2.3" are False. An empty or blank string returns
    ''' True.
    ''' </summary>
    Public Function isIntOrFloat(ByVal s As String) As Boolean
        ' scans s from end until last digit. If then only integer
        ' digits it is integer.
        ' only one '.' allowed
        ' if "." is last then it is an integer

        Dim i As Integer
        Dim ch As Char
        Dim endDigitHasBeenFound, dotHasBeenFound As Boolean

        On Error GoTo L1
        s = Trim(s)
        i = Len(s)
        endDigitHasBeenFound = False : dotHasBeenFound = False
        While i >= 1
            ch = charAt(s, i)
            If Not isDigit(ch) Then
                If (Not endDigitHasBeenFound) Or dotHasBeenFound Then Exit Function
                dotHasBeenFound = True
            Else : endDigitHasBeenFound = True
            End If
            i -= 1
        End While
        Return True
L1:
        Return False
    End Function

    ''' <summary>
    ''' pos becomes the 1-based position of the last c within t(1..pos), or 0.
    ''' </summary>
    Public Function scanback(ByVal t As String, ByRef pos As Integer, ByVal c As Char) As Boolean
        Dim mid_t As String
        mid_t = Mid(t, 1, pos)
        pos = 1 + mid_t.LastIndexOf(c)
        Return pos > 0 ' Not want to keep door open for later scanning backwards
    End Function

    ''' <summary>
    ''' The path keeps its trailing backslash: "C:\a\b.txt" gives "b.txt" and "C:\a\".
    ''' </summary>
    Public Function removePath(ByVal fullFilename As String, ByRef path As String) As String
        ' scans fullFilename from back to front and takes away
        ' everything after last '\' reurn that string as  file name
        ' return the path

        Dim pos As Integer

        pos = Len(fullFilename)
        If scanback(fullFilename, pos, "\"c) Then
            removePath = Mid(fullFilename, pos + 1)
            path = Mid(fullFilename, 1, pos)
        Else : removePath = fullFilename : path = ""
        End If
    End Function

    ''' <summary>
    ''' ext keeps its dot: "b.tar.gz" gives "b.tar" and ".gz". Without a dot returns False and
    ''' leaves prename and ext unchanged.
    ''' </summary>
    Public Function takeFileNameIntoPieces(ByVal fName As String, ByRef path As String, ByRef prename As String, ByRef ext As String) As Boolean

        'splits complete name into path and file name without extension, and extension

        Dim fn As String = removePath(fName, path)
        Dim pos As Integer = Len(fn)

        If scanback(fn, pos, "."c) Then
            prename = Mid(fn, 1, pos - 1)
            ext = Mid(fn, pos)
            Return True
        End If
    End Function

    Public Function concLines(ByRef s1 As String, ByRef s2 As String) As String
        'concatenates lines and returns to lines

        If Len(s1) = 0 Then concLines = s2 Else concLines = s1 & vbCrLf & s2
    End Function

    ''' <summary>
    ''' Math.Round rounds midpoints to even, and CStr uses the current culture's decimal separator.
    ''' Example: CRound(3, 2) gives "3.00". When d &lt;= 0, the rounded text is returned unpadded.
    ''' </summary>
    Public Function CRound(ByRef exp As Double, ByRef d As Integer) As String
        'CRounds exp
        'and then pads the end with zeroes to make up d decimals

        Dim i, count As Integer

        'get first string of Rounded expression
        Dim rounded As String = CStr(Math.Round(exp, d))

        Dim ch As Char
        If d > 0 Then
            'finds the decimal separator to the left of the decimals
            count = Len(rounded)
            Do While count > 0
                ch = charAt(rounded, count)
                If Not isDigit(ch) Then Exit Do
                count -= 1
            Loop
            ' A count of 0 or a stop at "-" means there is no separator, so the culture's own
            ' separator is appended.
            If count = 0 Or ch = "-"c Then
                ch = charAt(CStr(Math.Round(1.2, 1)), 2) ' which is "."
                rounded &= ch
                count = Len(rounded)
            End If

            'and Then fill with trailing zeroes
            For i = d - (Len(rounded) - count) To 1 Step -1
                rounded &= "0"
            Next i
        End If

        Return rounded
    End Function

    ''' <summary>
    ''' Val only understands ".", so the last non-digit after the first character becomes ".".
    ''' "12,75" gives 12.75. The first character is never replaced, which keeps a leading sign.
    ''' </summary>
    Public Function CVal(ByVal s As String) As Double
        ' outputs number in form XXXXXXXXXXXXX.XXXXXXXXXXXXXX
        Dim i As Integer
        Dim s2 As String = s
        For i = Len(s) To 2 Step -1
            Dim ch As Char
            ch = charAt(s, i)
            If Not isDigit(ch) Then
                If ch = "."c Then Exit For
                s2 = Mid(s, 1, i - 1) & "." & Mid(s, i + 1)
                Exit For
            End If
        Next
        CVal = Val(s2)

    End Function
    ''' <summary>
    ''' Counts characters after the last "." or ",": "12,345" gives 3.
    ''' </summary>
    Public Function decimalsInString(ByRef w As String) As Integer
        Dim s As String
        Dim i As Integer

        On Error GoTo L0

        Dim wTrim As String = Trim(w)
        For i = Len(wTrim) To 1 Step -1
            s = Mid(wTrim, i, 1)
            If s = "." Or s = "," Then Return Len(wTrim) - i
        Next i
L0: Return 0
    End Function

    ''' <summary>
    ''' Iterative threshold over arr(startIx..endIx), both ends inclusive. It starts at the mean
    ''' level, then repeatedly sets the threshold to the midpoint of the mean below it and the mean
    ''' at or above it. It stops when the value no longer changes or after 20 rounds. Example:
    ''' 10,10,200,200 gives mean 105, half means 10 and 200, midpoint 105, so 105 is returned. Any
    ''' runtime error returns 0.
    ''' </summary>
    Public Function ThresholdRidler(ByRef arr() As Byte, ByRef startIx As Integer, ByRef endIx As Integer) As Byte
        Dim thr As Integer
        Dim lng = endIx - startIx + 1
        Dim mul, div, br, count As Integer
        Dim histo(255) As Integer
        Dim l, L2, arsum, thr_mem, c As Integer
        Const max_level As Integer = 255

        On Error GoTo L0

        'computes the summation Of nearest higher And nearest lower intensity levels

        arsum = 0
        For l = 0 To lng - 1
            L2 = l + startIx
            histo(arr(L2)) = histo(arr(L2)) + 1 'Histogram  bin
            arsum = arsum + arr(L2)
        Next l

        thr = CInt(arsum / lng)

        Do
            mul = 0 : div = 0
            For l = 0 To thr - 1
                mul = mul + l * histo(l)
                div = div + histo(l)
            Next l
            ' Doubling div and count halves each mean, so the sum of the two quotients is their
            ' midpoint.
            div = div + div
            br = 0 : count = 0
            For l = thr To max_level
                br = br + l * histo(l)
                count = count + histo(l)
            Next l
            count = count + count
            ' An empty lower half counts as mean 0. count is forced to 1 only when both halves are
            ' empty.
            If div = 0 Then
                div = 1 : If count = 0 Then count = 1
            End If
            thr_mem = thr
            thr = CInt((mul / div) + (br / count))
            c += 1
        Loop Until thr_mem = thr Or c >= 20

        Return CByte(thr)

L0:     ThresholdRidler = Nothing : Exit Function

    End Function

    ''' <summary>
    ''' regionStep must be positive, or the window never reaches the end of arr. Each window of
    ''' regionLng pixels gets its own threshold, and the last window is shifted back to end exactly
    ''' at UBound(arr). On error returns False.
    ''' </summary>
    Public Function ThresholdRegions(ByRef arr() As Byte, ByRef regionLng As Integer, ByRef regionStep As Integer, ByRef r_thresholds() As Byte) As Boolean
        Dim i, c As Integer
        Dim offset, low, high, extra, ladder() As Integer
        Dim ladderSum, ladderCount() As Integer

        On Error GoTo L0

        Dim atEnd As Boolean

        ' lng is the last index, not the count, so these arrays hold lng + 1 entries.
        Dim lng As Integer = UBound(arr)
        ReDim ladder(lng)
        ReDim ladderCount(lng)

        low = 0           'low Is offset of starting point of region in arr() which has regionLng
        high = regionLng - 1 'high Is offset of endpoint
        If high > lng Then high = lng

        Do
            atEnd = high = lng
            c = ThresholdRidler(arr, low, high)

            For i = low To high
                ladder(i) = ladder(i) + c
                ladderCount(i) = ladderCount(i) + 1
            Next i
            If Not atEnd Then
                low += regionStep
                high += regionStep
                If high > lng Then high = lng : low = high - regionLng + 1
            End If
        Loop Until atEnd

        'and now average out the  ladders by avareging

        For c = 0 To lng
            ' Positions skipped when regionStep exceeds regionLng keep threshold 0.
            If ladderCount(c) = 0 Then ladderCount(c) = 1
            ladder(c) = CInt(ladder(c) / ladderCount(c))
        Next c

        '    smooth thresholds

        extra = 10   'points of averaging backward a number of points
        ' The moving average spans 10 points, or fewer for arrays shorter than that.
        If extra > lng + 1 Then extra = lng + 1

        For c = 0 To extra - 1
            offset += ladder(c)
        Next c
        ladderSum = CInt(offset / extra)

        ' Forward moving average: ladder(k) becomes the mean of ladder(k .. k+extra-1).
        ' ladder(c-1) leaves the running sum before it is overwritten, so later sums still use
        ' unsmoothed values.
        For c = 1 To lng - extra + 1
            offset = offset - ladder(c - 1) + ladder(c + extra - 1)
            ladder(c - 1) = ladderSum
            ladderSum = CInt(offset / extra)
        Next c

        ' The last points take the mean of the final window.
        For c = lng - extra + 1 To lng
            ladder(c) = ladderSum
        Next c

        ReDim r_thresholds(lng)
        For c = 0 To lng
            r_thresholds(c) = CByte(ladder(c))
        Next c

        Return True

L0: Return False

    End Function


    ''' <summary>
    ''' row() is 1-based, and row(0) is unused.
    ''' </summary>
    Public Sub getRowsFromMultiRowString(ByVal t As String, ByRef row() As String, ByRef rows As Integer)
        'finds first, second ... rows and return the rows and the number of rows
        Dim p As Integer
        Dim lineEnd As Integer
        Dim Pc As Integer
        rows = 0
        If t = "" Then
            Exit Sub
        End If

        For p = 1 To Len(t)
            Pc = InStr(p, t, vbCrLf) ' multiline divider
            If Pc > 0 Then
                lineEnd = Pc - 1
            Else : lineEnd = Len(t)
            End If
            rows += 1
            p = lineEnd + 2 ' toallow for another vbCrLf
        Next
        ReDim row(rows)
        For p = 1 To Len(t)
            Pc = InStr(p, t, vbCrLf)
            If Pc > 0 Then
                lineEnd = Pc - 1
            Else : lineEnd = Len(t)
            End If
            ' A Dim without initializer inside a loop keeps its value across iterations, so i
            ' counts rows.
            Dim i As Integer
            i = i + 1
            If lineEnd >= p Then row(i) = Mid(t, p, lineEnd - p + 1)
            p = lineEnd + 2
        Next
    End Sub

    ''' <summary>
    ''' If lowLim exceeds highLim, lowLim wins.
    ''' </summary>
    Function minMaxEnclose(ByVal x As Integer, ByVal lowLim As Integer, ByVal highLim As Integer) As Integer
        'returns x enclosed within limits
        Dim tx As Integer
        If x > highLim Then tx = highLim Else tx = x
        If tx < lowLim Then tx = lowLim
        minMaxEnclose = tx
    End Function

    ''' <summary>
    ''' Compares squared distances strictly. The Static value is recomputed on every call. Integer
    ''' squares can overflow once coordinate differences reach about 32768.
    ''' </summary>
    Public Function isTrialPointBetweenTwoOthersx(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByRef y2 As Integer, ByVal xTry As Integer, ByVal yTry As Integer) As Boolean
        'reports true if point xyTry is closer to both x1y1 and x2y2 than they are to each other
        Dim dToTry1, dToTry2 As Integer
        Static d1Try2 As Integer

        d1Try2 = (x1 - x2) * (x1 - x2) + (y1 - y2) * (y1 - y2)
        dToTry1 = (xTry - x1) * (xTry - x1) + (yTry - y1) * (yTry - y1)
        dToTry2 = (xTry - x2) * (xTry - x2) + (yTry - y2) * (yTry - y2)
        isTrialPointBetweenTwoOthersx = ((dToTry1 < d1Try2) And (dToTry2 < d1Try2))
    End Function

    Public Function isTrialPointBetweenTwoOthers(ByVal p1 As Point, ByVal p2 As Point, ByVal tryPoint As Point, ByVal radius2 As Integer) As Boolean
        'reports true if tryPoint is within squared distance radius2 of both p1 and p2
        Dim dToTry1, dToTry2 As Integer

        dToTry1 = (tryPoint.X - p1.X) * (tryPoint.X - p1.X) + (tryPoint.Y - p1.Y) * (tryPoint.Y - p1.Y)
        dToTry2 = (tryPoint.X - p2.X) * (tryPoint.X - p2.X) + (tryPoint.Y - p2.Y) * (tryPoint.Y - p2.Y)
        isTrialPointBetweenTwoOthers = ((dToTry1 < radius2) And (dToTry2 < radius2))

    End Function

    ''' <summary>
    ''' radius2 returns the squared distance p1-p2 for isTrialPointBetweenTwoOthers. The rectangle
    ''' bounds where circles of that radius around both points overlap, clipped to the picture.
    ''' Example: (10,10) and (13,14) give radius2 = 25 and Rectangle(8, 9, 8, 7).
    ''' </summary>
    Public Function getRectangleForTrialArea(ByVal pictSize As Size, ByVal p1 As Point, ByVal p2 As Point, ByRef radius2 As Integer) As Rectangle
        'returns rectangle for trial areas bewteen points

        Dim xMin, xMax, yMin, yMax As Integer
        Dim x1, x2, y1, y2 As Integer

        xMin = If(p1.X < p2.X, p1.X, p2.X)
        xMax = If(p1.X > p2.X, p1.X, p2.X)

        yMin = If(p1.Y < p2.Y, p1.Y, p2.Y)
        yMax = If(p1.Y > p2.Y, p1.Y, p2.Y)
        radius2 = (p1.X - p2.X) * (p1.X - p2.X) + (p1.Y - p2.Y) * (p1.Y - p2.Y)

        'following limit test actions catches the otherwise missing width =0 situation

        Dim radius As Integer = CInt(Math.Sqrt(radius2))
        x1 = Math.Max(xMax - radius, 0)
        x2 = Math.Min(xMin + radius, pictSize.Width - 1)
        y1 = Math.Max(yMax - radius, 0)
        y2 = Math.Min(yMin + radius, pictSize.Height - 1)

        Return New Rectangle(x1, y1, x2 - x1 + 1, y2 - y1 + 1) ' creates a rectangle for trial areas
    End Function

    ''' <summary>
    ''' Example: (0,0) to (10,4) at 0.25 gives (2, 1), because CInt rounds 2.5 to even.
    ''' </summary>
    Public Function newPointBetweenP1P2(ByVal P1 As Point, ByVal P2 As Point, ByVal relDistToP1 As Single) As Point
        'computes new point between P1 and P2 at relative distance relDistToP1 to P1
        'relDistToP1 is limited to the 0 to 1 range (which covers intoplation and extrapolation
        'from neighbour points)
        'if relDistToP1 = 0 then newPoint = P1

        If relDistToP1 <= 0 Then Return P1
        If relDistToP1 >= 1 Then Return P2

        Return New Point(CInt(P1.X + relDistToP1 * (P2.X - P1.X)), _
                         CInt(P1.Y + relDistToP1 * (P2.Y - P1.Y)))

    End Function

    ''' <summary>
    ''' The value runs from after "#B#" to the next "#". On success leftover is rebuilt from the
    ''' untrimmed txt, and a tail shorter than 2 characters is dropped. Otherwise returns False,
    ''' with leftover = Trim(txt) and blueChannel unchanged. Example: "ab#B#12#cd" gives 12 and
    ''' "abcd".
    ''' </summary>
    Public Function removeBlueValue(ByVal txt As String, ByRef blueChannel As Single, ByRef leftover As String) As Boolean
        'removes #B# xxxxxx# from txt and outputs blueChannel value and leftover 
        'be carefull about counting the leftOver at the front end (taking that into account when using the function
        leftover = Trim(txt)

        Dim BposL As Integer = InStr(txt, "#B#")
        If BposL > 0 Then
            Dim bPosR As Integer = BposL + 3
            Dim blueSt = scanto(txt, bPosR, "#"c)
            If aNumber(blueSt) Then
                ' aNumber tests only the first character; CValSng reads the rest without throwing.
                blueChannel = CValSng(blueSt)
                Dim front As String = ""
                If BposL > 1 Then front = Mid(txt, 1, BposL - 1)
                Dim back As String = Mid(txt, bPosR + 1)
                If back.Length < 2 Then back = ""
                leftover = front & back
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Everything up to and including "#W#" is dropped, and the rest is not trimmed. Without the
    ''' tag returns False with leftover = Trim(txt).
    ''' </summary>
    Public Function removeSeasonwoodTag(ByVal txt As String, ByRef leftover As String) As Boolean
        'removes #W# and what is in front of it from txt and outputs leftover 
        'be carefull about counting the leftOver at the front end (taking that into account when using the function
        leftover = Trim(txt)

        Dim BposL As Integer = InStr(leftover, "#W#")
        If BposL > 0 Then
            leftover = Mid(leftover, BposL + 3)
            Return True
        End If

    End Function

    ''' <summary>
    ''' p must not be (0,0), since a zero length makes the scale infinite. The length is rounded to
    ''' an integer first.
    ''' </summary>
    Public Function scaleToSize(ByVal p As Point, ByVal lng As Integer) As Point
        'scales the point to the lng from basepoint

        Dim scale As Double = lng / lengthOfVector(p)
        Return New Point(CInt(p.X * scale), CInt(p.Y * scale))
    End Function

    Public Function lengthOfVector(ByVal p As Point) As Integer
        'finds length of vector p
        Return CInt(Math.Sqrt(p.X * p.X + p.Y * p.Y))
    End Function

    ''' <summary>
    ''' Returns the point infront units beyond p1, away from p2. Example: p1 = (10,0), p2 = (0,0),
    ''' infront = 5 gives (15,0).
    ''' </summary>
    Public Function newPointBeforeP1P2(ByVal p1 As Point, ByVal p2 As Point, ByVal infront As Integer) As Point
        'retuirns new Point set infront of p1

        Dim scaledPoint As Point = p1 - CType(p2, Size)
        scaledPoint = scaleToSize(scaledPoint, infront)
        Return p1 + CType(scaledPoint, Size)


    End Function

    ''' <summary>
    ''' Reads the global Err object, so call it inside an On Error handler before Err is cleared.
    ''' </summary>
    Public Sub errorMessage(ByVal t As String)
        If Err.Number <> 0 Then
            t &= vbCrLf & "The internal error message is:" & vbCrLf & _
                      Err.Number.ToString & " " & Err.Description
        End If
        MsgBox(t)

    End Sub

    Public Function todayDateTimeSec() As String
        Return Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
    End Function

    Public Function withinLimits(ByVal v As Double, ByVal lowlimit As Double, ByVal highLimit As Double) As Boolean

        Return v >= lowlimit And v <= highLimit

    End Function

    Public Function CValSng(ByVal s As String) As Single

        Return CSng(CVal(s))

    End Function

    ''' <summary>
    ''' A dot in first or last position yields "": ".ini" and "a." give "".
    ''' </summary>
    Public Function fileNameExtension(ByVal filename As String) As String

        If filename = "" Then Return ""
        Dim p As Integer = filename.Length
        Dim dotP As Boolean = scanback(filename, p, "."c)
        If dotP AndAlso p > 1 AndAlso filename.Length - p > 0 Then
            Return Mid(filename, p)
        End If
        Return ""
    End Function

End Module
