''' <summary>
''' A form that sums the ring widths in each of several chosen .pos files and writes one line per
''' file, holding the file's short name, the chosen delimiter and the rounded sum, to a text file.
''' The Start handler first asks for the output file, then for the input files, and stops if either
''' step yields nothing. The input paths go into the shared 1-based arrays, which
''' createShortfilenames and the write loop then read by the same index. A small set of 1-based
''' string helpers strips each path and extension to build the short names.
''' </summary>
Public Class frmCalcOuterWidth
    ''' <summary>
    ''' Full input paths, 1-based: slot 0 is left unused and slots 1 to fileNames hold the chosen
    ''' files.
    ''' </summary>
    Private filename() As String
    Private fileNames As Integer = 0
    ''' <summary>
    ''' Parallel to filename: shortFilename(i) is the name of filename(i) without its folder or
    ''' extension.
    ''' </summary>
    Private shortFilename() As String

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim fileoutname As String
        fileoutname = getOutputFilename()
        If fileoutname = "" Then Exit Sub
        ' The two field arrays are passed ByRef, so this call fills filename and fileNames before
        ' createShortfilenames reads them.
        If selectOpenPosFiles(filename, fileNames) Then
            If fileNames > 0 Then
                createShortfilenames()
                ' calculate
                Dim sum As Double
                Dim filenumber As Integer
                filenumber = FreeFile()
                FileOpen(filenumber, fileoutname, OpenMode.Output)
                For i = 1 To fileNames
                    sum = getSumOfWidths(filename(i))
                    ' The delimiter is tab or comma, as the radio buttons choose, and the sum is
                    ' passed through CRound with 2 before being joined to the line.
                    PrintLine(filenumber, shortFilename(i) + If(rdTab.Checked, vbTab, ","c) + CRound(sum, 2))
                Next
                FileClose(filenumber)
                txtMsg.Text = txtMsg.Text + "Result from " + fileNames.ToString + " pos-files in " + fileoutname + vbCrLf & vbCrLf
            End If
        End If
    End Sub
    Public Function getOutputFilename() As String
        Dim cmdDialog As System.Windows.Forms.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        ' If the dialog raises an error, the handler returns without setting a value, so the
        ' String result is Nothing, which VB's = "" test in the caller treats as empty.
        On Error GoTo getFileNames_Error
        cmdDialog.Title = "Select an output file for storing bark widths!"
        cmdDialog.Filter = "txt-files (*.txt)|*.txt"
        cmdDialog.OverwritePrompt = True
        ' Determine whether the user selected a file from the save dialog box.
        If cmdDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            getOutputFilename = cmdDialog.FileName()
        Else
            getOutputFilename = ""
        End If
        cmdDialog.Dispose
        Exit Function

getFileNames_Error:
        cmdDialog.Dispose
        Exit Function
    End Function
    ''' <summary>
    ''' Returns False when the dialog is not confirmed, because success is only assigned inside the
    ''' OK branch.
    ''' </summary>
    Public Function selectOpenPosFiles(ByRef fileName() As String, ByRef filenames As Integer) As Boolean
        Dim cmdDialog As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Dim success As Boolean = False

        On Error GoTo getFileNames_Error

        cmdDialog.Title = "Select .pos files (ctrl-click singular files or shift-click first and last of a group)"
        ' Set the file filter by key word. You can comment this statement in VB to not show any
        ' kind of files (exe - dll - ocx ..). This way you can select any files.
        ' If you add any other files than .pos, you must add the file type also!
        cmdDialog.Filter = ".pos files | *.pos"
        cmdDialog.Multiselect = True
        ' Determine whether the user selected a file from the open dialog box.
        If cmdDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If retrieveFileNamesFromOpenFileDialog(cmdDialog, fileName, filenames) Then
                If rdTab.Checked Then
                    success = True
                Else
                    Dim cntComma As Integer = 0
                    Dim exampleFile As String = ""
                    Dim i As Integer
                    ' Counts the names that contain a comma and keeps the first one found as the
                    ' example, since exampleFile is set only while the count is 1 and still empty.
                    For i = 1 To filenames
                        If InStr(fileName(i), ",") > 0 Then
                            cntComma += 1
                        End If
                        If cntComma = 1 And exampleFile = "" Then
                            exampleFile = fileName(i)
                        End If
                    Next
                    ' With the comma delimiter, a comma in a name would add a column to that
                    ' output line, so the whole selection is refused until those files are
                    ' removed.
                    If cntComma > 0 Then
                        MsgBox("You use "","" as a delimiter while you have " + cntComma.ToString + " files (e.g. " + exampleFile + ")" + vbCrLf + "with that character within its filename." + vbCrLf + "Unselect these file(s) or change delimiter.")
                    Else
                        success = True
                    End If
                End If

            End If
            selectOpenPosFiles = success
        End If  ' show openfiledialog
        cmdDialog.Dispose
        Exit Function

getFileNames_Error:
        cmdDialog.Dispose
        If Err.Number = 32755 Then
            ' User has selected Cancel -> no error
            selectOpenPosFiles = fileNames
        Else
            selectOpenPosFiles = False
        End If
        Exit Function

    End Function
    Private Function retrieveFileNamesFromOpenFileDialog(ByVal cdOpen As System.Windows.Forms.OpenFileDialog _
                , ByRef fileName() As String, ByRef fileNames As Integer) As Boolean
        Dim i As Integer
        ' Both branches fill slots from index 1, leaving slot 0 empty as the rest of the form
        ' expects.
        If Not cdOpen.Multiselect Then
            ReDim fileName(1)
            fileName(1) = cdOpen.FileName()
            fileNames = 1
        Else
            fileNames = cdOpen.FileNames.Length
            ReDim fileName(fileNames)

            ' FileNames(1) to FileNames(n-1) keep their places and FileNames(0) goes last, so for
            ' dialog entries A, B, C the array holds B, C, A in slots 1 to 3.
            For i = 1 To fileNames - 1
                fileName(i) = cdOpen.FileNames(i)
            Next
            fileName(fileNames) = cdOpen.FileNames(0)
        End If
        retrieveFileNamesFromOpenFileDialog = (fileNames > 0)
    End Function
    Private Sub createShortfilenames()
        Dim i, pos As Integer
        Dim path As String = ""
        ReDim shortFilename(fileNames)
        For i = 1 To fileNames
            ' save shortfilenames
            shortFilename(i) = removePath(filename(i), path)
            pos = 1
            ' The name is cut at its first dot. "a.b.pos" gives "a", and a name
            ' without a dot is kept whole.
            shortFilename(i) = scanto(shortFilename(i), pos, "."c)
        Next
    End Sub
    ''' <summary>
    ''' Searches the first pos characters of t for the last c. On success pos becomes that 1-based
    ''' position, and otherwise it becomes 0.
    ''' </summary>
    Function scanback(ByVal t As String, ByRef pos As Integer, ByVal c As Char) As Boolean
        Dim p As Integer
        Dim head As String
        head = Mid(t, 1, pos)
        ' For "C:\d\x.pos" with pos 10, the last "\" is at index 4, so p is 5. A missing character
        ' gives -1 + 1 = 0.
        p = head.LastIndexOf(c) + 1
        scanback = (p > 0)
        pos = p
        Return scanback
    End Function
    Public Function removePath(ByVal fullFilename As String, ByRef path As String) As String
        ' Finds the last folder separator ("\" on Windows, "/" under Mono) and stores all characters
        ' up to it in path. All after it is returned as filename.
        Dim pos As Integer
        pos = Len(fullFilename)
        ' For "C:\d\x.pos", scanback sets pos to 5, so the name is "x.pos" and path is "C:\d\".
        If scanback(fullFilename, pos, IO.Path.DirectorySeparatorChar) Then
            removePath = Mid(fullFilename, pos + 1)
            path = Mid(fullFilename, 1, pos)
        Else
            removePath = fullFilename
            path = ""
        End If
        Return removePath
    End Function
    ''' <summary>
    ''' Returns the text from the 1-based position p up to, but not including, the first c. It then
    ''' moves p to that c, or to one past the end when no c is found.
    ''' </summary>
    Public Function scanto(ByVal t As String, ByRef p As Integer, ByVal c As Char) As String
        Dim pos, q As Integer
        Dim result As String
        result = ""
        If Len(t) > 0 Then
            ' q is the number of characters left from p to the end, so the loop ends at the end of
            ' the string even if c never appears.
            q = Len(t) - p + 1
            pos = p
            While (q > 0) And (charAt(t, pos) <> c)
                pos += 1
                q -= 1
            End While
            ' For "x.pos" with p = 1, the loop stops at pos 2 on the dot, so the result is Mid(t,
            ' 1, 1) = "x" and p becomes 2. An empty t returns "" and leaves p as it was.
            result = Mid(t, p, pos - p)
            p = pos
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads a character by 1-based position. Any position outside 1 to Len(t) gives Chr(0), which
    ''' scanto's loop treats as just another non-matching character.
    ''' </summary>
    Public Function charAt(ByVal t As String, ByVal p As Integer) As Char
        If (p > 0) And (p <= Len(t)) Then
            charAt = t.Chars(p - 1)
        Else
            charAt = Chr(0)
        End If
        Return charAt
    End Function
    Public Function getSumOfWidths(ByVal fileName As String) As Double
        Dim posReader As dotPosDendroReader
        Dim sum As Double
        sum = 0.0
        posReader = New dotPosDendroReader
        Dim ok As Boolean
        ok = False
        ' A file the reader fails to open gives 0, the same as a file with no rings, so the output
        ' cannot tell the two apart.
        If Not posReader.pwdRead_dotPos(fileName, ok) Then
            getSumOfWidths = 0.0
            Exit Function
        End If
        On Error GoTo readError_Handler
        With posReader
            Dim i As Integer
            For i = 1 To .rings
                sum = sum + .Rwidth(i)
            Next
        End With
        getSumOfWidths = sum
        Exit Function

' After the message, the function returns without assigning a result, so it gives the Double
' default of 0.
readError_Handler:
        If Err.Description <> "" Then
            MsgBox("Error when reading, filename= " + fileName + " " + Err.Description)
        End If
    End Function

    Private Sub frmCalcOuterWidth_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The message box is kept 220 units above the form's bottom edge and against its right
        ' side, and the label, radio buttons and Start button are stacked from it downward.
        txtMsg.Top = Me.Height - 220
        txtMsg.Left = Me.Width - txtMsg.Width - 30
        Label1.Top = txtMsg.Top + txtMsg.Height + 20
        Label1.Left = txtMsg.Left + 5
        rdTab.Top = Label1.Top + 20
        rdTab.Left = Label1.Left
        rdComma.Top = rdTab.Top + 20
        rdComma.Left = rdTab.Left
        ' Lines up the bottom of the Start button with the bottom of the comma radio button.
        btnStart.Top = rdComma.Top + rdComma.Height - btnStart.Height
        btnStart.Left = Me.Width - btnStart.Width - 30
        txtInfo.Width = Me.Width - 30
        txtInfo.Height = txtMsg.Top - 40
    End Sub

End Class
