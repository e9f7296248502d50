Imports System.IO

''' <summary>
''' Main window for turning a photo of a paper sheet into a flat scan. It finds or accepts four
''' sheet corners and resamples the enclosed area into a rectangle sized to a chosen paper aspect
''' ratio, written to a working JPEG. It can then whiten the paper background in color or gray
''' before the user saves the result. Most state lives in form fields and in label and text box
''' texts that the steps below read back.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Full path of the photo from the command line, with surrounding quotes removed. The preview,
    ''' edge detection, crop and rotate steps each reload the image from this path.
    ''' </summary>
    Dim SourceImageFileName As String
    ''' <summary>
    ''' Set to the application startup folder in Form1_Load. The working output file OutFileName
    ''' lives here.
    ''' </summary>
    Dim FolderRoot As String
    Dim InfoFileName As String
    ''' <summary>
    ''' Preview bitmap sized to fit SourcePictureBox. Corner markers and outlines are drawn onto it,
    ''' and MakeSampleImage replaces it with a fresh copy.
    ''' </summary>
    Dim SampleImg As Bitmap
    ''' <summary>
    ''' Form-level counters shared by LoadSizes, MarkPoint, ImgToGray and ImgToColor. A call that
    ''' loops on Intg1 changes it for any caller still using it.
    ''' </summary>
    Dim Intg1 As Integer, Intg2 As Integer
    Dim FilNum1 As Integer, FilPos1 As Integer, FilLin1 As String, FilLen1 As Long
    Dim InByte As Byte
    Dim SampleHeight As Integer, SampleWidth As Integer
    ''' <summary>
    ''' OrgWidth and OrgHeight hold the source photo's pixel size, set by MakeSampleImage. The click
    ''' handler uses them to map preview clicks back to source pixels.
    ''' </summary>
    Dim OrgWidth As Integer, OrgHeight As Integer, AvgRed As Integer, AvgGre As Integer, AvgBlu As Integer
    ''' <summary>
    ''' Approximate average sampled channel brightness, recovered from the thresholds in
    ''' DetectEdges.
    ''' </summary>
    Dim OverAvgR As Integer, OverAvgG As Integer, OverAvgB As Integer
    Dim PointX As Integer, PointY As Integer, ImgPointX As Double, ImgPointY As Double, SamplePointX As Integer, SamplePointY As Integer
    Dim LineColr As Color, FndPtColr As Color, ChkPtColr As Color
    ''' <summary>
    ''' Preview-space positions of the clicked corners, kept between clicks so each new click can
    ''' draw a line from the previous corner.
    ''' </summary>
    Dim Pt1x As Integer, Pt2x As Integer, Pt3x As Integer, Pt4x As Integer, Pt1y As Integer, Pt2y As Integer, Pt3y As Integer, Pt4y As Integer
    ''' <summary>
    ''' Crop output sizes are rounded down to a multiple of this, and the brightness correction
    ''' works in square tiles of this size.
    ''' </summary>
    Dim CellSize As Integer
    ''' <summary>
    ''' Name of the working output file inside FolderRoot. It is overwritten by each crop and
    ''' correction and moved away on save.
    ''' </summary>
    Dim OutFileName As String
    ''' <summary>
    ''' Once True, the picture-box click handler ignores further corner clicks.
    ''' </summary>
    Dim ImageHasBeenCropped As Boolean
    Dim RootUrl As String


    ''' <summary>
    ''' Deletes the working output file when the form closes. On Error Resume Next lets the form
    ''' close even if the delete fails, for example while the file is still open as the displayed
    ''' image.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        If System.IO.File.Exists(Application.StartupPath & Path.DirectorySeparatorChar & OutFileName) Then Kill(Application.StartupPath & Path.DirectorySeparatorChar & OutFileName)
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LineColr = Color.DarkBlue
        FndPtColr = Color.LightGreen
        ChkPtColr = Color.Red

        OutFileName = "out.jpg"
        RootUrl = "http://www.keys.example/"

        ' ConfirmActivation ends the process on a missing or rejected key, so nothing below runs
        ' in that case.
        Call ConfirmActivation()
        CellSize = 30       'maximum cell size


        ' Command() returns the raw argument text. A path dropped onto the icon may arrive wrapped
        ' in double quotes (Chr(34)), so a leading quote and a trailing quote are removed
        ' separately, e.g. a quoted "a b.jpg" becomes a b.jpg.
        If Command() <> "" Then
            SourceImageFileName = Command()
            If Mid(SourceImageFileName, 1, 1) = Chr(34) Then
                SourceImageFileName = Mid(SourceImageFileName, 2, Len(SourceImageFileName) - 1)
            End If
            If Mid(SourceImageFileName, Len(SourceImageFileName), 1) = Chr(34) Then
                SourceImageFileName = Mid(SourceImageFileName, 1, Len(SourceImageFileName) - 1)
            End If
        End If
        ' An empty ErrorText at the end of the checks means the file is accepted.
        Dim ErrorText As String = ""
        'error checking before we show the form
        If SourceImageFileName = "" Then ErrorText = "Please drag a picture of your document onto the program icon."
        ' The extension test compares only the last four characters, case-insensitively, so .JPG
        ' passes and .jpeg does not. A nonempty name shorter than four characters skips these
        ' checks and reaches the message box and exit below with no text set.
        If Len(SourceImageFileName) >= 4 Then
            If LCase(Mid(SourceImageFileName, Len(SourceImageFileName) - 3, 4)) <> ".jpg" And LCase(Mid(SourceImageFileName, Len(SourceImageFileName) - 3, 4)) <> ".gif" And LCase(Mid(SourceImageFileName, Len(SourceImageFileName) - 3, 4)) <> ".bmp" And LCase(Mid(SourceImageFileName, Len(SourceImageFileName) - 3, 4)) <> ".png" Then ErrorText = "Please drag a picture of your document onto the program icon."
            If System.IO.File.Exists(SourceImageFileName) = False Then ErrorText = "Please drag a picture of your document onto the program icon."
            If ErrorText = "" Then
                ' The form is shown and painted before LoadImage starts, so the window is visible
                ' during the slow per-pixel preview and edge-detection work.
                Me.Show()
                FolderRoot = Application.StartupPath
                Application.DoEvents()
                LoadImage()
                Exit Sub
            End If
        End If
        ' Every rejected input ends here: the message is shown and the application exits.
        MsgBox(ErrorText)
        Application.Exit()
    End Sub
    
    ''' <summary>
    ''' Builds the preview and runs automatic corner detection. Form1_Load and RotateButton_Click
    ''' both call it. MakeSampleImage must run first so SampleImg, OrgWidth and OrgHeight exist.
    ''' LoadSizes must run before DetectEdges, because DetectEdges walks SizesListBox to pick the
    ''' paper size whose aspect ratio matches the detected sheet.
    ''' </summary>
    Sub LoadImage()
        MakeSampleImage()
        ImageHasBeenCropped = False
        SourcePictureBox.Image = SampleImg
        LoadingLabel.Visible = False
        Application.DoEvents()
        ' The corner-click counter is kept as this label's text and restarts at zero for a new
        ' image.
        PointCountLabel.Text = "0"
        LoadSizes()
        DetectEdges()
        Label4.Text = "Click on the sheet corners to manually crop or 'Align Sheet' to use the automatic boundaries."
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Checks a registry flag stored through GetSetting/SaveSetting. An empty flag prompts for a
    ''' key, and a key accepted by ValidateKey stores the flag as REG. A stored value other than REG
    ''' is rejected without prompting. A blank or rejected entry leaves KeyOk False, and End then
    ''' terminates the process at once.
    ''' </summary>
    Sub ConfirmActivation()
        Dim KeyOk As Boolean, FirstUse As String = ""
        KeyOk = False
        ' Any error while reading the setting is ignored, which leaves FirstUse empty so the user
        ' is prompted.
        On Error Resume Next
        FirstUse = GetSetting("Reg", "Startup", "First", "")
        On Error GoTo 0
        If FirstUse = "" Then
            FirstUse = InputBox("Please enter a product key." & vbLf & "One can be obtained at " & vbLf & RootUrl, "ShootAndScan", "")
            If FirstUse <> "" Then
                If ValidateKey(FirstUse) = True Then
                    KeyOk = True
                    SaveSetting("Reg", "Startup", "First", "REG")
                    MsgBox("Thanks for your support!")
                Else
                    MsgBox("That key wasn't accepted..")
                    KeyOk = False
                End If
            End If
        ElseIf FirstUse <> "REG" Then
            KeyOk = False
            MsgBox("That key wasn't accepted..")
        Else
            KeyOk = True
        End If
        If KeyOk = False Then End
    End Sub


    ''' <summary>
    ''' Asks for a destination and moves the working file there, then exits the application.
    ''' Cancelling leaves FileName empty, and the colour, gray and save buttons are re-enabled so
    ''' the user can try again.
    ''' </summary>
    Sub SaveOutFile()
        SaveFileDialog1.DefaultExt = "jpg"
        SaveFileDialog1.Filter = "Jpegs (*.jpg)|*.jpg|All files (*.*)|*.*"
        SaveFileDialog1.Title = "Choose where to save the file..."
        SaveFileDialog1.ShowDialog()
        If SaveFileDialog1.FileName <> "" Then
            ' The displayed image was loaded from the working file, which stays open until it is
            ' disposed, so it is disposed before the move.
            SourcePictureBox.Image.Dispose()
            If File.Exists(SaveFileDialog1.FileName) = True Then
                ' An existing file at the destination is deleted first, because MoveFile without
                ' an overwrite flag fails when the target exists.
                Kill(SaveFileDialog1.FileName)
            End If
            My.Computer.FileSystem.MoveFile(FolderRoot & Path.DirectorySeparatorChar & OutFileName, SaveFileDialog1.FileName)
            Application.Exit()
        Else
            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True only for a ten-character string whose characters at three fixed positions
    ''' (counted from 1 by Mid) match fixed values, with the two letter checks ignoring case. All
    ''' other characters are not examined.
    ''' </summary>
    Function ValidateKey(ByVal InKey As String) As Boolean
        ValidateKey = False
        If Len(InKey) = 10 Then
            If UCase(Mid(InKey, 2, 1)) = "B" Then
                If Mid(InKey, 4, 1) = "4" Then
                    If UCase(Mid(InKey, 8, 1)) = "L" Then
                        ValidateKey = True
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Reloads the full source photo and draws it scaled onto SampleImg, covering SampleImg's own
    ''' width and height plus one pixel. The destination size comes from SampleImg itself, so
    ''' MakeSampleImage must create SampleImg before calling this.
    ''' </summary>
    Sub ResizeImage(ByVal EndWidth As Integer, ByVal EndHeight As Integer)
        Dim SourceImage As Bitmap
        Dim MyGraphic As Graphics
        SourceImage = System.Drawing.Bitmap.FromFile(SourceImageFileName)
        MyGraphic = Graphics.FromImage(SampleImg) ' create destination
        MyGraphic.DrawImage(SourceImage, 0, 0, SampleImg.Width + 1, SampleImg.Height + 1) ' draw scaled
        MyGraphic.Dispose()
        SourceImage.Dispose()
    End Sub

    ''' <summary>
    ''' Fills three parallel list boxes from the stored sizes string. Each entry has the form
    ''' description,WIDTHxHEIGHT and ends with |; a default list is saved the first time. The loop
    ''' collects characters into FilLin1 until a | is reached, drops the bar and any leading line
    ''' feed, and splits at the first comma. The remainder is then split at x. For example, Legal
    ''' Portrait,8.5x14| adds Legal Portrait to SizesListBox, 8.5 to the width list and 14 to the
    ''' height list.
    ''' </summary>
    Sub LoadSizes()
        Dim SizesText As String
        SizesListBox.Items.Clear()
        SizesHeightListBox.Items.Clear()
        SizesWidthListBox.Items.Clear()
        SizesText = GetSetting("Line", "Startup", "Sizes", "")
        If SizesText = "" Then SaveSetting("Line", "Startup", "Sizes", "8.5x11 Portrait,8.5x11|8.5x11 Landscape,11x8.5|11x17 Portrait,11x17|11x17 Landscape,17x11|Legal Portrait,8.5x14|Legal Landscape,14x8.5|15x21 Landscape,21x15|17x22 Landscape,22x17|24x36 Landscape,36x24|30x42 Landscape,42x30|34x44 Landscape,44x34|Business Card,3.5x2|Check,6x2.75|")
        SizesText = GetSetting("Line", "Startup", "Sizes", "")
        ' FilLin1 is a form field, so it is cleared after each entry to keep the next entry's text
        ' separate.
        For FilPos1 = 1 To Len(SizesText)
            InByte = Asc(Mid(SizesText, FilPos1, 1))
            FilLin1 = FilLin1 & Chr(InByte)
            If InByte = 124 Then 'end of line marker found
                FilLin1 = Mid(FilLin1, 1, Len(FilLin1) - 1)
                If Mid(FilLin1, 1, 1) = vbLf Then FilLin1 = Mid(FilLin1, 2, Len(FilLin1) - 1)
                For Intg1 = 1 To Len(FilLin1)
                    If Mid(FilLin1, Intg1, 1) = "," Then
                        SizesListBox.Items.Add(Mid(FilLin1, 1, Intg1 - 1))
                        Intg2 = Len(FilLin1)
                        FilLin1 = Mid(FilLin1, Intg1 + 1, Len(FilLin1) - Intg1)
                        ' Setting the counter past the end stops the comma search after the first
                        ' comma, so the description is split off only once.
                        Intg1 = Intg2 + 1
                    End If
                Next Intg1
                For Intg1 = 1 To Len(FilLin1)
                    If Mid(FilLin1, Intg1, 1) = "x" Then
                        SizesWidthListBox.Items.Add(Mid(FilLin1, 1, Intg1 - 1))
                        SizesHeightListBox.Items.Add(Mid(FilLin1, Intg1 + 1, Len(FilLin1) - Intg1))
                    End If
                Next Intg1
                FilLin1 = ""
            End If
        Next FilPos1
        ' Selecting the first size fires SizesListBox_SelectedIndexChanged, which copies that size
        ' into WidthTextBox and HeightTextBox. The list must therefore hold at least one entry.
        SizesListBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Finds the sheet automatically. Brightness thresholds come from the image centre, and scans
    ''' inward from each side at 30% and 70% find edge points. These points give four edge lines,
    ''' whose pairwise intersections are the corners. The threshold ratio rises on each pass until
    ''' all four corners land inside the image, or detection gives up at StartupError. The corners
    ''' are pulled slightly inward, stored in the Point labels, drawn on the preview, and used to
    ''' select the best matching paper size.
    ''' </summary>
    Sub DetectEdges()
        Dim ThrBlu As Integer, ThrGre As Integer, ThrRed As Integer, PicWidt As Integer, PicHeig As Integer, AspRtio As Integer
        Dim MyColr As Color
        Dim BordrRat As Integer
        Dim EndX As Integer, EndY As Integer
        Dim SourceImage As Bitmap

        SourceImage = System.Drawing.Bitmap.FromFile(SourceImageFileName)
        LoadingLabel.Text = "Finding Edges..."
        LoadingLabel.Visible = True
        Application.DoEvents()

        ' EdgeSeek holds eight x,y edge points from element 1 on. Pairs 1-2 and 3-4 are the left
        ' edge at 30% and 70% height, and 5-6 and 7-8 the right edge at the same heights. Pairs
        ' 9-12 are the top edge and 13-16 the bottom edge, at 30% and 70% width.
        Dim EdgeSeek(16) As Integer
        Dim StepX As Integer, StepY As Integer
        Dim LnSlop1 As Double, LnSlop2 As Double, LnSlop3 As Double, LnSlop4 As Double
        ' LnInter holds the corners as x,y pairs from element 1, clockwise from top-left: 1-2
        ' top-left, 3-4 top-right, 5-6 bottom-right, 7-8 bottom-left. This is the same order as
        ' the manual clicks and the Point1 to Point4 labels.
        Dim LnInter(8) As Integer
        Dim PixCnt As Integer
        ' The ratio is raised before each use, so the first pass uses 0.113. Passes continue up to
        ' 0.971, which allows 67 attempts before StartupError.
        Dim ThrRatio As Double = 0.1

        ' Margin of 0.7% of the shorter side, rounded into an Integer. For a 3000x4000 photo this
        ' gives 21 pixels.
        If SourceImage.Height > SourceImage.Width Then BordrRat = 0.007 * SourceImage.Width Else BordrRat = 0.007 * SourceImage.Height
        Dim MatchFound As Boolean
        Dim StartX As Integer, StartY As Integer, ImgCols As Integer, ImgRows As Integer
        Do
            ThrRatio = ThrRatio + 0.013
            If ThrRatio > 0.98 Then GoTo StartupError

            ' Samples a grid over the middle 30%-70% of the image, with a step of one fifteenth of
            ' that span. A 1000-pixel width gives StartX 300, EndX 700 and StepX 27. Only pixels
            ' above 60 on every channel count towards the average, so dark content does not pull
            ' it down.
            StartX = CInt(Math.Round(SourceImage.Width * 0.3, 0))
            EndX = CInt(Math.Round(SourceImage.Width * 0.7, 0))
            StepX = CInt(Math.Round((EndX - StartX) / 15, 0))
            StartY = CInt(Math.Round(SourceImage.Height * 0.3, 0))
            EndY = CInt(Math.Round(SourceImage.Height * 0.7, 0))
            StepY = CInt(Math.Round((EndY - StartY) / 15, 0))
            PixCnt = 0
            ThrRed = 0
            ThrGre = 0
            ThrBlu = 0
            For ImgCols = StartX To EndX Step StepX
                For ImgRows = StartY To EndY Step StepY
                    MyColr = SourceImage.GetPixel(ImgCols - 1, ImgRows - 1)
                    If MyColr.R > 60 And MyColr.G > 60 And MyColr.B > 60 Then
                        PixCnt = PixCnt + 1
                        ThrRed = ThrRed + MyColr.R
                        ThrGre = ThrGre + MyColr.G
                        ThrBlu = ThrBlu + MyColr.B
                    End If
                Next ImgRows
            Next ImgCols
            ' With no bright centre pixels there is nothing to base a threshold on, so detection
            ' stops.
            If PixCnt = 0 Then GoTo StartupError
            ' Each threshold is the average of the bright samples times the current ratio. For
            ' example, an average red of 200 at ratio 0.113 gives 23.
            ThrRed = CInt(Math.Round(ThrRed / PixCnt * ThrRatio, 0))
            ThrGre = CInt(Math.Round(ThrGre / PixCnt * ThrRatio, 0))
            ThrBlu = CInt(Math.Round(ThrBlu / PixCnt * ThrRatio, 0))
            ' Dividing back by the ratio recovers the average, for example 23 / 0.113 rounds to
            ' 204.
            OverAvgR = CInt(Math.Round(ThrRed / ThrRatio, 0))
            OverAvgG = CInt(Math.Round(ThrGre / ThrRatio, 0))
            OverAvgB = CInt(Math.Round(ThrBlu / ThrRatio, 0))

            ' Each scan walks from one side toward the other and keeps the first pixel brighter
            ' than the threshold on all three channels. The counters are 1-based, so GetPixel
            ' receives counter minus 1. Setting the counter past its end stops the scan early. If
            ' no pixel passes, the EdgeSeek pair keeps its value from the previous pass.
            ImgRows = CInt(Math.Round(SourceImage.Height * 0.3, 0))
            For ImgCols = 1 To SourceImage.Width
                MyColr = SourceImage.GetPixel(ImgCols - 1, ImgRows - 1)
                If MyColr.R > ThrRed And MyColr.G > ThrGre And MyColr.B > ThrBlu Then
                    EdgeSeek(1) = ImgCols
                    EdgeSeek(2) = ImgRows
                    ImgCols = SourceImage.Width + 1
                End If
            Next ImgCols
            ImgRows = CInt(Math.Round(SourceImage.Height * 0.7, 0))
            For ImgCols = 1 To SourceImage.Width
                MyColr = SourceImage.GetPixel(ImgCols - 1, ImgRows - 1)
                If MyColr.R > ThrRed And MyColr.G > ThrGre And MyColr.B > ThrBlu Then
                    EdgeSeek(3) = ImgCols
                    EdgeSeek(4) = ImgRows
                    ImgCols = SourceImage.Width + 1
                End If
            Next ImgCols
            ImgRows = CInt(Math.Round(SourceImage.Height * 0.3, 0))
            For ImgCols = SourceImage.Width To 1 Step -1
                MyColr = SourceImage.GetPixel(ImgCols - 1, ImgRows - 1)
                If MyColr.R > ThrRed And MyColr.G > ThrGre And MyColr.B > ThrBlu Then
                    EdgeSeek(5) = ImgCols
                    EdgeSeek(6) = ImgRows
                    ImgCols = 0
                End If
            Next ImgCols
            ImgRows = CInt(Math.Round(SourceImage.Height * 0.7, 0))
            For ImgCols = SourceImage.Width To 1 Step -1
                MyColr = SourceImage.GetPixel(ImgCols - 1, ImgRows - 1)
                If MyColr.R > ThrRed And MyColr.G > ThrGre And MyColr.B > ThrBlu Then
                    EdgeSeek(7) = ImgCols
                    EdgeSeek(8) = ImgRows
                    ImgCols = 0
                End If
            Next ImgCols
            ImgCols = CInt(Math.Round(SourceImage.Width * 0.3, 0))
            For ImgRows = 1 To SourceImage.Height
                MyColr = SourceImage.GetPixel(ImgCols - 1, ImgRows - 1)
                If MyColr.R > ThrRed And MyColr.G > ThrGre And MyColr.B > ThrBlu Then
                    EdgeSeek(9) = ImgCols
                    EdgeSeek(10) = ImgRows
                    ImgRows = SourceImage.Height + 1
                End If
            Next ImgRows
            ImgCols = CInt(Math.Round(SourceImage.Width * 0.7, 0))
            For ImgRows = 1 To SourceImage.Height
                MyColr = SourceImage.GetPixel(ImgCols - 1, ImgRows - 1)
                If MyColr.R > ThrRed And MyColr.G > ThrGre And MyColr.B > ThrBlu Then
                    EdgeSeek(11) = ImgCols
                    EdgeSeek(12) = ImgRows
                    ImgRows = SourceImage.Height + 1
                End If
            Next ImgRows
            ImgCols = CInt(Math.Round(SourceImage.Width * 0.3, 0))
            For ImgRows = SourceImage.Height To 1 Step -1
                MyColr = SourceImage.GetPixel(ImgCols - 1, ImgRows - 1)
                If MyColr.R > ThrRed And MyColr.G > ThrGre And MyColr.B > ThrBlu Then
                    EdgeSeek(13) = ImgCols
                    EdgeSeek(14) = ImgRows
                    ImgRows = 0
                End If
            Next ImgRows
            ImgCols = CInt(Math.Round(SourceImage.Width * 0.7, 0))
            For ImgRows = SourceImage.Height To 1 Step -1
                MyColr = SourceImage.GetPixel(ImgCols - 1, ImgRows - 1)
                If MyColr.R > ThrRed And MyColr.G > ThrGre And MyColr.B > ThrBlu Then
                    EdgeSeek(15) = ImgCols
                    EdgeSeek(16) = ImgRows
                    ImgRows = 0
                End If
            Next ImgRows

            LnSlop1 = (EdgeSeek(4) - EdgeSeek(2)) / (EdgeSeek(3) - EdgeSeek(1))
            LnSlop2 = (EdgeSeek(8) - EdgeSeek(6)) / (EdgeSeek(7) - EdgeSeek(5))
            LnSlop3 = (EdgeSeek(12) - EdgeSeek(10)) / (EdgeSeek(11) - EdgeSeek(9))
            LnSlop4 = (EdgeSeek(16) - EdgeSeek(14)) / (EdgeSeek(15) - EdgeSeek(13))

            ' Each corner is the intersection of the two edge lines through its neighbouring edge
            ' points. The Double result is rounded as it is stored into the Integer array.
            LnInter(1) = LineIntersectionX(EdgeSeek(1), EdgeSeek(2), EdgeSeek(3), EdgeSeek(4), EdgeSeek(9), EdgeSeek(10), EdgeSeek(11), EdgeSeek(12))
            LnInter(2) = LineIntersectionY(EdgeSeek(1), EdgeSeek(2), EdgeSeek(3), EdgeSeek(4), EdgeSeek(9), EdgeSeek(10), EdgeSeek(11), EdgeSeek(12))

            LnInter(3) = LineIntersectionX(EdgeSeek(9), EdgeSeek(10), EdgeSeek(11), EdgeSeek(12), EdgeSeek(5), EdgeSeek(6), EdgeSeek(7), EdgeSeek(8))
            LnInter(4) = LineIntersectionY(EdgeSeek(9), EdgeSeek(10), EdgeSeek(11), EdgeSeek(12), EdgeSeek(5), EdgeSeek(6), EdgeSeek(7), EdgeSeek(8))

            LnInter(5) = LineIntersectionX(EdgeSeek(5), EdgeSeek(6), EdgeSeek(7), EdgeSeek(8), EdgeSeek(13), EdgeSeek(14), EdgeSeek(15), EdgeSeek(16))
            LnInter(6) = LineIntersectionY(EdgeSeek(5), EdgeSeek(6), EdgeSeek(7), EdgeSeek(8), EdgeSeek(13), EdgeSeek(14), EdgeSeek(15), EdgeSeek(16))

            LnInter(7) = LineIntersectionX(EdgeSeek(1), EdgeSeek(2), EdgeSeek(3), EdgeSeek(4), EdgeSeek(13), EdgeSeek(14), EdgeSeek(15), EdgeSeek(16))
            LnInter(8) = LineIntersectionY(EdgeSeek(1), EdgeSeek(2), EdgeSeek(3), EdgeSeek(4), EdgeSeek(13), EdgeSeek(14), EdgeSeek(15), EdgeSeek(16))
        Loop While LnInter(1) <= 1 OrElse LnInter(2) <= 1 OrElse LnInter(3) >= SourceImage.Width OrElse LnInter(4) <= 1 OrElse LnInter(5) >= SourceImage.Width OrElse LnInter(6) >= SourceImage.Height OrElse LnInter(7) <= 1 OrElse LnInter(8) >= SourceImage.Height

        ' Each corner moves BordrRat pixels toward the sheet's interior, so the crop stays
        ' slightly inside the detected edges. Left corners move right, right corners move left,
        ' top corners move down and bottom corners move up.
        LnInter(1) = LnInter(1) + BordrRat
        LnInter(2) = LnInter(2) + BordrRat
        LnInter(3) = LnInter(3) - BordrRat
        LnInter(4) = LnInter(4) + BordrRat
        LnInter(5) = LnInter(5) - BordrRat
        LnInter(6) = LnInter(6) - BordrRat
        LnInter(7) = LnInter(7) + BordrRat
        LnInter(8) = LnInter(8) - BordrRat

        ' The labels are the shared store for the four corners. SquareCropSeq reads them and the
        ' click handler overwrites them. Trim removes the leading space that Str adds to positive
        ' numbers.
        Point1XLabel.Text = Trim(Str(LnInter(1)))
        Point1YLabel.Text = Trim(Str(LnInter(2)))
        Point2XLabel.Text = Trim(Str(LnInter(3)))
        Point2YLabel.Text = Trim(Str(LnInter(4)))
        Point3XLabel.Text = Trim(Str(LnInter(5)))
        Point3YLabel.Text = Trim(Str(LnInter(6)))
        Point4XLabel.Text = Trim(Str(LnInter(7)))
        Point4YLabel.Text = Trim(Str(LnInter(8)))

        ' The outline is scaled from source to preview pixels. The picture box is kept square and
        ' SampleImg keeps the source's proportions, so the width ratio used here for y is close to
        ' the height ratio.
        Call DrawLine(CInt(Val(Point1XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point1YLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point2XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point2YLabel.Text) * SampleImg.Width / SourceImage.Width), LineColr)
        Call DrawLine(CInt(Val(Point2XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point2YLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point3XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point3YLabel.Text) * SampleImg.Width / SourceImage.Width), LineColr)
        Call DrawLine(CInt(Val(Point3XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point3YLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point4XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point4YLabel.Text) * SampleImg.Width / SourceImage.Width), LineColr)
        Call DrawLine(CInt(Val(Point4XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point4YLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point1XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point1YLabel.Text) * SampleImg.Width / SourceImage.Width), LineColr)
        Call MarkPoint(CInt(Val(Point1XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point1YLabel.Text) * SampleImg.Height / SourceImage.Height), FndPtColr)
        Call MarkPoint(CInt(Val(Point2XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point2YLabel.Text) * SampleImg.Height / SourceImage.Height), FndPtColr)
        Call MarkPoint(CInt(Val(Point3XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point3YLabel.Text) * SampleImg.Height / SourceImage.Height), FndPtColr)
        Call MarkPoint(CInt(Val(Point4XLabel.Text) * SampleImg.Width / SourceImage.Width), CInt(Val(Point4YLabel.Text) * SampleImg.Height / SourceImage.Height), FndPtColr)

        ' The sheet's width is the average of the top and bottom edge widths, and its height is
        ' the average of the left and right edge heights.
        PicWidt = CInt((Val(Point2XLabel.Text) - Val(Point1XLabel.Text) + Val(Point3XLabel.Text) - Val(Point4XLabel.Text)) / 2)
        PicHeig = CInt((Val(Point4YLabel.Text) - Val(Point1YLabel.Text) + Val(Point3YLabel.Text) - Val(Point2YLabel.Text)) / 2)
        SourceImage.Dispose()
        ' The aspect ratio is stored as a rounded integer of width/height × 30. A 2550x3300 sheet
        ' gives 23, the same as 8.5x11.
        AspRtio = CInt(PicWidt / PicHeig * 30)

        ' Selects each size in turn, which refills the width and height boxes through
        ' SelectedIndexChanged. A size matches if its ratio × 30 rounds to within 1 of AspRtio,
        ' and the loop stops at the first match, leaving it selected. With no match the first size
        ' is reselected. PicWidt is reused as the loop counter, and errors while evaluating an
        ' entry are skipped.
        MatchFound = False
        On Error Resume Next
        For PicWidt = 1 To SizesListBox.Items.Count
            SizesListBox.SelectedIndex = PicWidt - 1
            If Math.Round(Val(WidthTextBox.Text) / Val(HeightTextBox.Text) * 30, 0) = AspRtio Then MatchFound = True
            If Math.Round(Val(WidthTextBox.Text) / Val(HeightTextBox.Text) * 30, 0) = AspRtio - 1 Then MatchFound = True
            If Math.Round(Val(WidthTextBox.Text) / Val(HeightTextBox.Text) * 30, 0) = AspRtio + 1 Then MatchFound = True
            If MatchFound = True Then PicWidt = SizesListBox.Items.Count + 1
        Next PicWidt
        If MatchFound = False Then SizesListBox.SelectedIndex = 0
        On Error GoTo 0
        ' Button5 runs the automatic crop. It is enabled only on this success path, because the
        ' StartupError jump skips this line.
        Button5.Enabled = True

' Reached both after successful detection and by the jumps on failure. In both cases the rotate
' and size buttons become usable again and the loading label is hidden.
StartupError:
        SourceImage.Dispose()
        RotateButton.Enabled = True
        Button6.Enabled = True
        Button7.Enabled = True
        LoadingLabel.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Automatic-crop path. It disables the size and rotate controls, then crops using the corners
    ''' in the Point labels and the ratio height/width from the current size. The result goes to the
    ''' working file, which is displayed before the correction and save buttons are enabled.
    ''' </summary>
    Sub SquareCropSeq()
        RotateButton.Enabled = False
        Button6.Enabled = False
        Button7.Enabled = False

        PointCountLabel.Text = "0"
        SizesListBox.Enabled = False
        Application.DoEvents()

        Call ImageSquareCrop(SourceImageFileName, CInt(Val(Point1XLabel.Text)), CInt(Val(Point1YLabel.Text)), CInt(Val(Point2XLabel.Text)), CInt(Val(Point2YLabel.Text)), CInt(Val(Point3XLabel.Text)), CInt(Val(Point3YLabel.Text)), CInt(Val(Point4XLabel.Text)), CInt(Val(Point4YLabel.Text)), (Val(HeightTextBox.Text) / Val(WidthTextBox.Text)), FolderRoot & Path.DirectorySeparatorChar & OutFileName)

        ProgressBar1.Visible = False
        ProgressBar1.Value = 0

        ' Image.FromFile keeps the working file open while it is displayed. ImgToGray, ImgToColor
        ' and SaveOutFile dispose the picture box image before replacing or moving the file.
        SourcePictureBox.Image = Image.FromFile(FolderRoot & Path.DirectorySeparatorChar & OutFileName)

        Button2.Enabled = True
        Button3.Enabled = True
        Button4.Enabled = True
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' X coordinate where the infinite line through (X1,Y1)-(X2,Y2) meets the line through
    ''' (X3,Y3)-(X4,Y4), using the determinant formula. Parallel lines make the denominator zero.
    ''' Example: (0,0)-(10,0) against (5,0)-(5,10) gives 500 / 100 = 5.
    ''' </summary>
    Function LineIntersectionX(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByVal X4 As Double, ByVal Y4 As Double) As Double
        LineIntersectionX = ((X1 * Y2 - X2 * Y1) * (X3 - X4) - (X1 - X2) * (X3 * Y4 - Y3 * X4)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
    End Function

    ''' <summary>
    ''' Y coordinate from the same determinant formula and denominator as LineIntersectionX. For the
    ''' same two example lines it gives 0 / 100 = 0.
    ''' </summary>
    Function LineIntersectionY(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByVal X4 As Double, ByVal Y4 As Double) As Double
        LineIntersectionY = ((X1 * Y2 - X2 * Y1) * (Y3 - Y4) - (Y1 - Y2) * (X3 * Y4 - Y3 * X4)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
    End Function


    ''' <summary>
    ''' Resamples the quadrilateral given by four clockwise corners (1 top-left, 2 top-right, 3
    ''' bottom-right, 4 bottom-left) into an upright rectangle and saves it as a JPEG. Side1 and
    ''' Side2 are the left (1-4) and right (2-3) edges, and Side3 and Side4 are the top (1-2) and
    ''' bottom (4-3) edges. Each output dimension starts from the longer of its two opposite sides.
    ''' AspRatio is the paper's height divided by its width.
    ''' </summary>
    Sub ImageSquareCrop(ByVal InFileName As String, ByVal Point1x As Integer, ByVal Point1y As Integer, ByVal Point2x As Integer, ByVal Point2y As Integer, ByVal Point3x As Integer, ByVal Point3y As Integer, ByVal Point4x As Integer, ByVal Point4y As Integer, ByVal AspRatio As Double, ByVal OutFileName As String)
        Dim ColrPoint1 As Color, SourceImage As Bitmap
        Dim Side1Length As Integer, Side2Length As Integer, SquareX1 As Integer, SquareY1 As Integer
        Dim Pt1XM As Integer, Pt1YM As Integer, Pt2XM As Integer, Pt2YM As Integer
        Dim DestX As Integer, DestY As Integer
        Dim DestImg As Bitmap

        Button5.Enabled = False
        RotateButton.Enabled = False
        Side1Length = CInt(Math.Pow(Math.Pow((Point4y - Point1y), 2) + Math.Pow((Point4x - Point1x), 2), 0.5))
        Side2Length = CInt(Math.Pow(Math.Pow((Point3y - Point2y), 2) + Math.Pow((Point3x - Point2x), 2), 0.5))

        Dim Side3Length As Integer, Side4Length As Integer
        Side3Length = CInt(Math.Pow(Math.Pow((Point2y - Point1y), 2) + Math.Pow((Point2x - Point1x), 2), 0.5))
        Side4Length = CInt(Math.Pow(Math.Pow((Point3y - Point4y), 2) + Math.Pow((Point3x - Point4x), 2), 0.5))
        Dim FinalWidth As Integer, FinalHeight As Integer
        If Side1Length >= Side2Length Then FinalHeight = Side1Length Else FinalHeight = Side2Length
        If Side3Length >= Side4Length Then FinalWidth = Side3Length Else FinalWidth = Side4Length

        ' Reports resolution as average edge length in pixels per unit of the chosen size. For
        ' example, top and bottom edges averaging 2000 pixels on an 8.5-wide size show 235dpi.
        DpiLabel.Text = CStr(Math.Round(((Side3Length + Side4Length) / 2 / Val(WidthTextBox.Text)), 0)) & "dpi x " & CStr(Math.Round(((Side1Length + Side2Length) / 2 / Val(HeightTextBox.Text)), 0)) & "dpi"

        ' Enlarges one dimension to reach the paper ratio. Example: width 2000, height 2500 and
        ' AspRatio 11/8.5 = 1.294 give a target height of 2588. That exceeds 2500, so the height
        ' becomes 2588; otherwise the width would become height / AspRatio.
        If FinalHeight < FinalWidth * AspRatio Then FinalHeight = CInt(Math.Round(FinalWidth * AspRatio, 0)) Else FinalWidth = CInt(Math.Round(FinalHeight / AspRatio, 0))
        ' Both sizes are rounded down to whole cells and kept at least one cell: 2588 becomes 86 ×
        ' 30 = 2580 and 2000 becomes 1980. Whole cells let the tile loops in ImgToGray and
        ' ImgToColor cover the image exactly, and a minimum of 30 keeps the (size - 1) divisors
        ' below nonzero.
        FinalHeight = Math.Max(1, Int(FinalHeight / CellSize)) * CellSize
        FinalWidth = Math.Max(1, Int(FinalWidth / CellSize)) * CellSize

        DestImg = New Bitmap(FinalWidth, FinalHeight, Imaging.PixelFormat.Format24bppRgb)
        SourceImage = System.Drawing.Bitmap.FromFile(InFileName)
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = FinalHeight
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True
        ' For each output row, a point is interpolated down the left edge (1 to 4) and the right
        ' edge (2 to 3) at fraction (DestY-1)/(FinalHeight-1). Each output pixel then takes the
        ' nearest source pixel along the line between those two points at fraction
        ' (DestX-1)/(FinalWidth-1). The first row follows the top edge exactly and the last row
        ' the bottom edge.
        For DestY = 1 To FinalHeight
            Pt1XM = CInt(Point1x + (Point4x - Point1x) * ((DestY - 1) / (FinalHeight - 1)))
            Pt1YM = CInt(Point1y + (Point4y - Point1y) * ((DestY - 1) / (FinalHeight - 1)))
            Pt2XM = CInt(Point2x + (Point3x - Point2x) * ((DestY - 1) / (FinalHeight - 1)))
            Pt2YM = CInt(Point2y + (Point3y - Point2y) * ((DestY - 1) / (FinalHeight - 1)))
            For DestX = 1 To FinalWidth
                SquareX1 = CInt(Pt1XM + (Pt2XM - Pt1XM) * ((DestX - 1) / (FinalWidth - 1)))
                SquareY1 = CInt(Pt1YM + (Pt2YM - Pt1YM) * ((DestX - 1) / (FinalWidth - 1)))
                ColrPoint1 = SourceImage.GetPixel(SquareX1 - 1, SquareY1 - 1)
                DestImg.SetPixel(DestX - 1, DestY - 1, ColrPoint1)
            Next DestX
            ' Progress is updated once per output row, and DoEvents repaints the form during the
            ' long pixel loop.
            ProgressBar1.Value = DestY
            Application.DoEvents()
        Next DestY
        ProgressBar1.Value = 0
        ProgressBar1.Visible = False
        Application.DoEvents()

        ' The OutFileName parameter hides the form field of the same name, so the file goes to the
        ' path passed in.
        DestImg.Save(OutFileName, Imaging.ImageFormat.Jpeg)
        DestImg.Dispose()
        SourceImage.Dispose()
        Label4.Text = "Select a brightness correction method."
    End Sub

    ''' <summary>
    ''' Records the source size and rebuilds SampleImg so the photo fits the picture box with its
    ''' longer side filling the box. For example, a 3000x4000 photo in a 600-pixel box becomes
    ''' 450x600. Any markers and outlines drawn on the previous preview are discarded.
    ''' </summary>
    Sub MakeSampleImage()
        Dim SourceImage As Bitmap
        SourceImage = Bitmap.FromFile(SourceImageFileName)

        OrgHeight = SourceImage.Height
        OrgWidth = SourceImage.Width
        ' These text boxes hold the source size that the click handler uses to reject clicks
        ' outside the photo.
        SourceImgHeightTextBox.Text = Trim(Str(SourceImage.Height))
        SourceImgWidthTextBox.Text = Trim(Str(SourceImage.Width))
        If SourceImage.Height >= SourceImage.Width Then
            SampleHeight = SourcePictureBox.Height
            SampleWidth = CInt(OrgWidth / OrgHeight * SourcePictureBox.Width)
        Else
            SampleHeight = CInt(OrgHeight / OrgWidth * SourcePictureBox.Height)
            SampleWidth = SourcePictureBox.Width
        End If
        SampleImg = New Bitmap(SampleWidth, SampleHeight, Imaging.PixelFormat.Format24bppRgb)
        Call ResizeImage(SampleWidth, SampleHeight)
        SourceImage.Dispose()
    End Sub

    ''' <summary>
    ''' Adds one manual corner per click until the fourth click, which crops. Corners must go round
    ''' the sheet clockwise from top-left, because ImageSquareCrop treats corners 1-2 as the top
    ''' edge and 1-4 as the left edge. Clicks are ignored after a crop.
    ''' </summary>
    Private Sub SourcePictureBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SourcePictureBox.Click
        If ImageHasBeenCropped Then Exit Sub
        If PointCountLabel.Text = "4" Then Exit Sub
        LineColr = Color.DarkMagenta

        ' Cursor position relative to the form and then to the picture box, in preview pixels.
        PointX = (System.Windows.Forms.Cursor.Position.X - Me.Location.X) - SourcePictureBox.Location.X
        PointY = (System.Windows.Forms.Cursor.Position.Y - Me.Location.Y) - SourcePictureBox.Location.Y
        If OrgHeight >= OrgWidth Then
            ' The preview is centred in the square box, so for a portrait photo the horizontal
            ' offset is half the unused width. Example: box 600 and photo 3000x4000 give a
            ' displayed width of 450 and an offset of 75, so a click at x 300 maps to (300 - 75) /
            ' 450 × 3000 = 1500.
            ImgPointX = Math.Round((PointX - (1 - OrgWidth / OrgHeight) * SourcePictureBox.Width / 2) / (OrgWidth / OrgHeight * SourcePictureBox.Width) * OrgWidth, 0)
            ImgPointY = Math.Round(PointY / SourcePictureBox.Size.Height * OrgHeight, 0)
        Else
            ImgPointY = Math.Round((PointY - (1 - OrgHeight / OrgWidth) * SourcePictureBox.Height / 2) / (OrgHeight / OrgWidth * SourcePictureBox.Height) * OrgHeight, 0)
            ImgPointX = Math.Round(PointX / SourcePictureBox.Size.Width * OrgWidth, 0)
        End If
        ' Clicks that map outside the photo are dropped without advancing the corner count.
        If ImgPointX < 1 Then Exit Sub
        If ImgPointY < 1 Then Exit Sub
        If ImgPointX > Val(SourceImgWidthTextBox.Text) Then Exit Sub
        If ImgPointY > Val(SourceImgHeightTextBox.Text) Then Exit Sub
        PointCountLabel.Text = Trim(Str(Val(PointCountLabel.Text) + 1))
        If PointCountLabel.Text = "1" Then
            ' The first corner starts from a fresh preview, clearing any detected outline or
            ' earlier manual corners.
            Call MakeSampleImage()
            Point1XLabel.Text = Trim(Str(ImgPointX))
            Point1YLabel.Text = Trim(Str(ImgPointY))
            ' Preview coordinates of the corner are kept in the Pt fields so later clicks can draw
            ' connecting lines.
            Pt1x = CInt(Math.Round(ImgPointX / OrgWidth * SampleImg.Width, 0))
            Pt1y = CInt(Math.Round(ImgPointY / OrgHeight * SampleImg.Height, 0))
            Call MarkPoint(Pt1x, Pt1y, ChkPtColr)
        End If
        If PointCountLabel.Text = "2" Then
            Point2XLabel.Text = Trim(Str(ImgPointX))
            Point2YLabel.Text = Trim(Str(ImgPointY))
            Pt2x = CInt(Math.Round(ImgPointX / OrgWidth * SampleImg.Width, 0))
            Pt2y = CInt(Math.Round(ImgPointY / OrgHeight * SampleImg.Height, 0))
            Call MarkPoint(Pt2x, Pt2y, ChkPtColr)
            Call DrawLine(Pt1x, Pt1y, Pt2x, Pt2y, LineColr)
        End If

        If PointCountLabel.Text = "3" Then
            Point3XLabel.Text = Trim(Str(ImgPointX))
            Point3YLabel.Text = Trim(Str(ImgPointY))
            Pt3x = CInt(Math.Round(ImgPointX / OrgWidth * SampleImg.Width, 0))
            Pt3y = CInt(Math.Round(ImgPointY / OrgHeight * SampleImg.Height, 0))
            Call MarkPoint(Pt3x, Pt3y, ChkPtColr)
            Call DrawLine(Pt2x, Pt2y, Pt3x, Pt3y, LineColr)
        End If
        ' The fourth click closes the outline and crops immediately with the same call as
        ' SquareCropSeq. The counter resets, and ImageHasBeenCropped blocks further clicks.
        If PointCountLabel.Text = "4" Then
            Point4XLabel.Text = Trim(Str(ImgPointX))
            Point4YLabel.Text = Trim(Str(ImgPointY))
            Pt4x = CInt(Math.Round(ImgPointX / OrgWidth * SampleImg.Width, 0))
            Pt4y = CInt(Math.Round(ImgPointY / OrgHeight * SampleImg.Height, 0))
            Call MarkPoint(Pt4x, Pt4y, ChkPtColr)
            Call DrawLine(Pt3x, Pt3y, Pt4x, Pt4y, LineColr)
            Call DrawLine(Pt4x, Pt4y, Pt1x, Pt1y, LineColr)

            PointCountLabel.Text = "0"
            SizesListBox.Enabled = False
            Button6.Enabled = False
            Button7.Enabled = False
            RotateButton.Enabled = False
            ImageHasBeenCropped = True
            Label4.Text = " "
            Application.DoEvents()

            Call ImageSquareCrop(SourceImageFileName, CInt(Val(Point1XLabel.Text)), CInt(Val(Point1YLabel.Text)), CInt(Val(Point2XLabel.Text)), CInt(Val(Point2YLabel.Text)), CInt(Val(Point3XLabel.Text)), CInt(Val(Point3YLabel.Text)), CInt(Val(Point4XLabel.Text)), CInt(Val(Point4YLabel.Text)), (Val(HeightTextBox.Text) / Val(WidthTextBox.Text)), FolderRoot & Path.DirectorySeparatorChar & OutFileName)

            ProgressBar1.Visible = False
            ProgressBar1.Value = 0

            SourcePictureBox.Image = Image.FromFile(FolderRoot & Path.DirectorySeparatorChar & OutFileName)

            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Draws a 13-pixel plus sign centred on the 1-based point (X,Y). Pixels that fall outside
    ''' SampleImg raise errors that On Error Resume Next skips, so markers near an edge are drawn
    ''' partly. Reassigning the Image property refreshes the display.
    ''' </summary>
    Sub MarkPoint(ByVal X As Integer, ByVal Y As Integer, ByVal Colr As Color)
        On Error Resume Next
        For Intg1 = -6 To 6
            SampleImg.SetPixel(X + Intg1 - 1, Y - 1, Colr)
            SampleImg.SetPixel(X - 1, Y + Intg1 - 1, Colr)
        Next Intg1
        SourcePictureBox.Image = SampleImg
    End Sub

    ''' <summary>
    ''' Draws a dashed line on the preview. It steps one pixel per unit of length and plots only
    ''' when Int(i/5) is even, giving alternating runs of 5 drawn and 5 skipped positions (1-4
    ''' drawn, 5-9 skipped, 10-14 drawn). Out-of-range points are skipped by On Error Resume Next.
    ''' </summary>
    Sub DrawLine(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal Colr As Color)
        Dim Lngth1 As Integer, CntY As Integer, CntX As Integer, Intg1 As Integer

        On Error Resume Next
        Lngth1 = CInt(Math.Pow(Math.Pow((X2 - X1), 2) + Math.Pow((Y2 - Y1), 2), 0.5))

        For Intg1 = 1 To Lngth1
            If Int(Int(Intg1 / 5) / 2) * 2 = Int(Intg1 / 5) Then
                CntX = CInt(Math.Round(Intg1 / Lngth1 * (X2 - X1), 0) + X1)
                CntY = CInt(Math.Round(Intg1 / Lngth1 * (Y2 - Y1), 0) + Y1)
                SampleImg.SetPixel(CntX - 1, CntY - 1, Colr)
            End If
        Next Intg1

        SourcePictureBox.Image = SampleImg
    End Sub

    Private Sub CloseLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Keeps the picture box square. MakeSampleImage's fitting and the click-to-pixel mapping both
    ''' depend on this.
    ''' </summary>
    Private Sub SourcePictureBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles SourcePictureBox.Resize
        SourcePictureBox.Width = SourcePictureBox.Height
    End Sub

    ''' <summary>
    ''' The three size lists are parallel by index, so the selected description's index picks its
    ''' width and height.
    ''' </summary>
    Private Sub SizesListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SizesListBox.SelectedIndexChanged
        WidthTextBox.Text = SizesWidthListBox.Items(SizesListBox.SelectedIndex)
        HeightTextBox.Text = SizesHeightListBox.Items(SizesListBox.SelectedIndex)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Whitens the paper background in gray. The image is processed in CellSize tiles, and each
    ''' tile's paper colour is estimated from sampled pixels that are bright on all channels. Each
    ''' channel above 85% of that estimate becomes 255, and the pixel becomes a gray level. The
    ''' result replaces the working file and the save dialog opens.
    ''' </summary>
    Sub ImgToGray(ByVal InFileName)
        Dim ColrRed As Integer, ColrGre As Integer, ColrBlu As Integer, ColrGray As Integer
        Dim SquareX1 As Integer, SquareX2 As Integer, SquareY1 As Integer, SquareY2 As Integer
        Dim CellX As Integer, CellY As Integer
        Dim SourceImage As Bitmap
        Dim MyColr As Color
        Dim CellHeig As Integer, CellWdth As Integer, PixCnt As Integer
        Dim SampleSteps As Integer
        Dim ColrRed2 As Integer, ColrGre2 As Integer, ColrBlu2 As Integer
        Dim ColorTolerance As Integer, BrightProbe As Double

        SourceImage = System.Drawing.Bitmap.FromFile(InFileName)
        Button2.Enabled = False
        Button3.Enabled = False
        Button4.Enabled = False
        ' One progress step per column of tiles.
        ProgressBar1.Maximum = CInt(SourceImage.Width / CellSize)
        ProgressBar1.Minimum = 0
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True

        BrightProbe = 1
        CellHeig = CellSize 'cell height
        CellWdth = CellSize    'cell width
        ' With 30-pixel cells this gives 15 sample steps per side, i.e. every 2nd pixel.
        If CellWdth <= CellHeig Then SampleSteps = CellWdth * 0.5 Else SampleSteps = CellHeig * 0.5
        For CellX = 1 To SourceImage.Width - 1 Step CellSize
            Application.DoEvents()
            ProgressBar1.Value = ProgressBar1.Value + 1
            For CellY = 1 To SourceImage.Height - 1 Step CellSize
                SquareX1 = CellX
                SquareX2 = CellX + CellWdth
                SquareY1 = CellY
                SquareY2 = CellY + CellHeig
                PixCnt = 0
                ColrRed2 = 0
                ColrGre2 = 0
                ColrBlu2 = 0
                ColorTolerance = 50
                ' Tiles with fewer than 15 bright samples loosen the tolerance by 2 and sample
                ' again, with counts and sums carried over. Once the tolerance drops below zero
                ' every sample qualifies, so the loop always ends.
                Do
                    For Intg1 = SquareX1 To SquareX2 - 1 Step (SquareX2 - SquareX1) / SampleSteps
                        For Intg2 = SquareY1 To SquareY2 - 1 Step (SquareY2 - SquareY1) / SampleSteps
                            MyColr = SourceImage.GetPixel(Intg1 - 1, Intg2 - 1)
                            If MyColr.R > ColorTolerance AndAlso MyColr.G > ColorTolerance AndAlso MyColr.B > ColorTolerance Then
                                ColrRed2 = ColrRed2 + MyColr.R
                                ColrGre2 = ColrGre2 + MyColr.G
                                ColrBlu2 = ColrBlu2 + MyColr.B
                                PixCnt = PixCnt + 1
                            End If
                        Next Intg2
                    Next Intg1
                    If PixCnt < 15 Then ColorTolerance = ColorTolerance - 2
                Loop Until PixCnt >= 15
                ' Per-channel threshold at 85% of the sampled paper colour, e.g. an average red of
                ' 220 gives 187.
                ColrRed2 = CInt(ColrRed2 / PixCnt * 0.85)
                ColrGre2 = CInt(ColrGre2 / PixCnt * 0.85)
                ColrBlu2 = CInt(ColrBlu2 / PixCnt * 0.85)
                For Intg1 = SquareX1 To SquareX2 - 1
                    Application.DoEvents()
                    For Intg2 = SquareY1 To SquareY2 - 1
                        'test all the pixels within the square and set everything that is too similar
                        MyColr = SourceImage.GetPixel(Intg1 - 1, Intg2 - 1)
                        ColrRed = MyColr.R
                        ColrGre = MyColr.G
                        ColrBlu = MyColr.B
                        If BrightProbe <> 1 Then BrightProbe = (ColrRed + ColrGre + ColrBlu) / 3 / 255
                        If ColrRed > ColrRed2 * 0.7 And ColrGre > ColrGre2 * 0.7 And ColrBlu > ColrBlu2 * 0.7 Then BrightProbe = 1
                        ' Channels brighter than the tile's threshold are pushed to 255, so paper
                        ' becomes white while darker ink keeps its value.
                        If ColrRed > ColrRed2 Then ColrRed = 255
                        If ColrGre > ColrGre2 Then ColrGre = 255
                        If ColrBlu > ColrBlu2 Then ColrBlu = 255
                        ' The gray value is the mean of the three adjusted channels, scaled by
                        ' BrightProbe.
                        ColrGray = CInt(((ColrRed + ColrGre + ColrBlu) / 3) * BrightProbe)
                        MyColr = Color.FromArgb(ColrGray, ColrGray, ColrGray)
                        SourceImage.SetPixel(Intg1 - 1, Intg2 - 1, MyColr)
                    Next Intg2
                Next Intg1
            Next CellY
        Next CellX
        ProgressBar1.Value = 0
        ProgressBar1.Visible = False
        ' Both the displayed image and SourceImage hold the working file open. The result is
        ' therefore saved under a g-prefixed name, the bitmap is disposed, the old file is
        ' deleted, and the new one is renamed into place.
        SourcePictureBox.Image.Dispose()
        SourceImage.Save(FolderRoot & Path.DirectorySeparatorChar & "g" & OutFileName, Imaging.ImageFormat.Jpeg)

        SourceImage.Dispose()
        Kill(FolderRoot & Path.DirectorySeparatorChar & OutFileName)
        My.Computer.FileSystem.RenameFile(FolderRoot & Path.DirectorySeparatorChar & "g" & OutFileName, OutFileName)
        SourcePictureBox.Image = Image.FromFile(FolderRoot & Path.DirectorySeparatorChar & OutFileName)

        Call SaveOutFile()
    End Sub

    ''' <summary>
    ''' Same tile-based background whitening as ImgToGray, but with colour kept. The starting
    ''' tolerance is 30 and the threshold is 90% of the sampled paper colour. Channels above the
    ''' threshold become 255, and the other channels are left as they are.
    ''' </summary>
    Sub ImgToColor(ByVal InFileName)
        Dim ColrRed As Integer, ColrGre As Integer, ColrBlu As Integer
        Dim SquareX1 As Integer, SquareX2 As Integer, SquareY1 As Integer, SquareY2 As Integer
        Dim CellX As Integer, CellY As Integer
        Dim SourceImage As Bitmap
        Dim MyColr As Color
        Dim CellHeig As Integer, CellWdth As Integer, PixCnt As Integer
        Dim SampleSteps As Integer
        Dim ColrRed2 As Integer, ColrGre2 As Integer, ColrBlu2 As Integer
        Dim ColorTolerance As Integer

        SourceImage = System.Drawing.Bitmap.FromFile(InFileName)
        Button2.Enabled = False
        Button3.Enabled = False
        Button4.Enabled = False
        ProgressBar1.Maximum = CInt(SourceImage.Width / CellSize)
        ProgressBar1.Minimum = 0
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True

        CellHeig = CellSize 'cell height
        CellWdth = CellSize    'cell width
        If CellWdth <= CellHeig Then SampleSteps = CellWdth * 0.6 Else SampleSteps = CellHeig * 0.6
        For CellX = 1 To SourceImage.Width - 1 Step CellSize
            Application.DoEvents()
            ProgressBar1.Value = ProgressBar1.Value + 1
            For CellY = 1 To SourceImage.Height - 1 Step CellSize
                SquareX1 = CellX
                SquareX2 = CellX + CellWdth
                SquareY1 = CellY
                SquareY2 = CellY + CellHeig
                PixCnt = 0
                ColrRed2 = 0
                ColrGre2 = 0
                ColrBlu2 = 0
                ColorTolerance = 30
                Do
                    For Intg1 = SquareX1 To SquareX2 - 1 Step (SquareX2 - SquareX1) / SampleSteps
                        For Intg2 = SquareY1 To SquareY2 - 1 Step (SquareY2 - SquareY1) / SampleSteps
                            MyColr = SourceImage.GetPixel(Intg1 - 1, Intg2 - 1)
                            If MyColr.R > ColorTolerance AndAlso MyColr.G > ColorTolerance AndAlso MyColr.B > ColorTolerance Then
                                ColrRed2 = ColrRed2 + MyColr.R
                                ColrGre2 = ColrGre2 + MyColr.G
                                ColrBlu2 = ColrBlu2 + MyColr.B
                                PixCnt = PixCnt + 1
                            End If
                        Next Intg2
                    Next Intg1
                    If PixCnt < 15 Then ColorTolerance = ColorTolerance - 2
                Loop Until PixCnt >= 15
                ColrRed2 = CInt(ColrRed2 / PixCnt * 0.9)
                ColrGre2 = CInt(ColrGre2 / PixCnt * 0.9)
                ColrBlu2 = CInt(ColrBlu2 / PixCnt * 0.9)
                For Intg1 = SquareX1 To SquareX2 - 1
                    Application.DoEvents()
                    For Intg2 = SquareY1 To SquareY2 - 1
                        MyColr = SourceImage.GetPixel(Intg1 - 1, Intg2 - 1)
                        ColrRed = MyColr.R
                        ColrGre = MyColr.G
                        ColrBlu = MyColr.B
                        If ColrRed > ColrRed2 Then ColrRed = 255
                        If ColrGre > ColrGre2 Then ColrGre = 255
                        If ColrBlu > ColrBlu2 Then ColrBlu = 255
                        MyColr = Color.FromArgb(ColrRed, ColrGre, ColrBlu)
                        SourceImage.SetPixel(Intg1 - 1, Intg2 - 1, MyColr)
                    Next Intg2
                Next Intg1
            Next CellY
        Next CellX
        ProgressBar1.Value = 0
        ProgressBar1.Visible = False
        SourcePictureBox.Image.Dispose()
        SourceImage.Save(FolderRoot & Path.DirectorySeparatorChar & "g" & OutFileName, Imaging.ImageFormat.Jpeg)

        SourceImage.Dispose()
        Kill(FolderRoot & Path.DirectorySeparatorChar & OutFileName)
        My.Computer.FileSystem.RenameFile(FolderRoot & Path.DirectorySeparatorChar & "g" & OutFileName, OutFileName)
        SourcePictureBox.Image = Image.FromFile(FolderRoot & Path.DirectorySeparatorChar & OutFileName)

        Call SaveOutFile()
    End Sub

    ''' <summary>
    ''' Colour correction of the current working file.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Call ImgToColor(FolderRoot & Path.DirectorySeparatorChar & OutFileName)
    End Sub

    ''' <summary>
    ''' Gray correction of the current working file.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        Call ImgToGray(FolderRoot & Path.DirectorySeparatorChar & OutFileName)
    End Sub

    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call SaveOutFile()
    End Sub

    Private Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call DetectEdges()
    End Sub

    ''' <summary>
    ''' Runs the automatic crop and then blocks manual corner clicks on the result.
    ''' </summary>
    Private Sub Button5_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Call SquareCropSeq()
        ImageHasBeenCropped = True
    End Sub

    ''' <summary>
    ''' Appends a new size built from three prompts as description,WIDTHxHEIGHT| to the stored list,
    ''' then reloads the lists. A cancelled prompt adds an empty part, and the entry is appended
    ''' anyway.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim SizeEntry As String
        SizeEntry = InputBox("Please enter a description for this size.", "ShootAndScan")
        SizeEntry = SizeEntry & ","
        SizeEntry = SizeEntry & InputBox("Please enter a width for this size.", "ShootAndScan")
        SizeEntry = SizeEntry & "x"
        SizeEntry = SizeEntry & InputBox("Please enter a height for this size.", "ShootAndScan")
        SizeEntry = SizeEntry & "|"
        SaveSetting("Line", "Startup", "Sizes", GetSetting("Line", "Startup", "Sizes") & SizeEntry)
        Call LoadSizes()
    End Sub

    ''' <summary>
    ''' Rebuilds the selected entry's text from the list and the width and height boxes, removes
    ''' that exact text from the stored list, and reloads. Example: removing B,3x4| from
    ''' A,1x2|B,3x4| leaves A,1x2|. If the boxes were edited the text matches nothing and the list
    ''' is saved unchanged. Each match rebuilds NewText from the original string, so only the last
    ''' match is removed.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim SizeEntry As String, SizesText As String
        Dim NewText As String
        Dim Intg1 As Integer
        SizeEntry = SizesListBox.SelectedItem & "," & WidthTextBox.Text & "x" & HeightTextBox.Text & "|"
        SizesText = GetSetting("Line", "Startup", "Sizes", "")
        NewText = SizesText

        For Intg1 = 1 To Len(SizesText)
            If Mid(SizesText, Intg1, Len(SizeEntry)) = SizeEntry Then NewText = Mid(SizesText, 1, Intg1 - 1) & Mid(SizesText, Intg1 + Len(SizeEntry), Len(SizesText) - Len(SizeEntry) - Intg1 + 1)
        Next Intg1
        SaveSetting("Line", "Startup", "Sizes", NewText)
        Call LoadSizes()
    End Sub

    Private Sub Button4_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
        Call SaveOutFile()
    End Sub

    ''' <summary>
    ''' Rotates the source photo file on disk by 90 degrees clockwise, saving to a .tmp file and
    ''' then replacing the original. The preview and detection are then rebuilt from it. The old
    ''' working output is deleted because its corners no longer apply.
    ''' </summary>
    Private Sub RotateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotateButton.Click
        Dim ReadImage As System.Drawing.Image

        LoadingLabel.Text = "Rotating Photo..."
        LoadingLabel.Visible = True

        Button6.Enabled = False
        Button7.Enabled = False
        Button5.Enabled = False
        RotateButton.Enabled = False
        SizesListBox.Enabled = False
        SourcePictureBox.Visible = False
        Application.DoEvents()
        ' The displayed preview and SampleImg are released before the source file is replaced.
        SourcePictureBox.Image.Dispose()

        If File.Exists(Application.StartupPath & Path.DirectorySeparatorChar & OutFileName) Then
            Kill(Application.StartupPath & Path.DirectorySeparatorChar & OutFileName)
        End If

        ReadImage = Image.FromFile(SourceImageFileName)
        ReadImage.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)
        ReadImage.Save(SourceImageFileName & ".tmp")
        ReadImage.Dispose()
        SampleImg.Dispose()
        SourcePictureBox.ImageLocation = ""
        Kill(SourceImageFileName)
        Rename(SourceImageFileName & ".tmp", SourceImageFileName)

        Call LoadImage()
        Button6.Enabled = True
        Button7.Enabled = True
        RotateButton.Enabled = True
        SizesListBox.Enabled = True
        SourcePictureBox.Visible = True
        LoadingLabel.Visible = False
        Application.DoEvents()
    End Sub
End Class
