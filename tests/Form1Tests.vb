' Each job of Form1, run through its own controls and handlers on a photo that the test draws:
' a light 8.5 x 11 sheet with three dark blue lines, turned 4 degrees, on a dark 600 x 800 background.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' The sheet is 340 x 440 pixels, the 8.5 x 11 shape (440 / 340 ≈ 1.294 = 11 / 8.5), centred on
    ''' the origin so that SheetTurn turns it about its own middle.
    ''' </summary>
    Shared ReadOnly Sheet As New RectangleF(-170, -220, 340, 440)
    ''' <summary>
    ''' A new folder for each test-class instance; the constructor creates it and Dispose deletes it
    ''' with everything the test saved there.
    ''' </summary>
    ReadOnly WorkFolder As String = Path.Combine(Path.GetTempPath(), "ShootAndScanTests" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The path where the tests expect Form1 to leave out.jpg, matching the OutFileName and
    ''' FolderRoot that Start sets.
    ''' </summary>
    ReadOnly OutFile As String = Path.Combine(Application.StartupPath, "out.jpg")
    Dim Main As Form1
    Dim PhotoFile As String

    Sub New()
        Directory.CreateDirectory(WorkFolder)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ' Main is still Nothing when a test never calls Start, and it may already be closed by the
        ' test itself, so both cases are skipped.
        If Not Main Is Nothing AndAlso Not Main.IsDisposed Then Main.Close()
        Directory.Delete(WorkFolder, True)
    End Sub

    ''' <summary>
    ''' GDI+ prepends by default, so points are turned 4 degrees about the origin first and then
    ''' moved to the photo's centre (300, 400); a new matrix is built on each call because DrawPhoto
    ''' hands it to the Graphics.
    ''' </summary>
    Shared Function SheetTurn() As Drawing2D.Matrix
        SheetTurn = New Drawing2D.Matrix()
        SheetTurn.Translate(300, 400)
        SheetTurn.Rotate(4)
    End Function

    ' The sheet's corners on the photo, clockwise from the top left, Inset pixels in from its edges.
    Shared Function SheetCorners(ByVal Inset As Single) As PointF()
        ' With Inset 0 the top-left (-170, -220) turns to about (-154.2, -231.3) and lands near
        ' (145.8, 168.7); with y pointing down, this order runs clockwise on screen.
        Dim Corners() As PointF = {New PointF(Sheet.Left + Inset, Sheet.Top + Inset), New PointF(Sheet.Right - Inset, Sheet.Top + Inset), New PointF(Sheet.Right - Inset, Sheet.Bottom - Inset), New PointF(Sheet.Left + Inset, Sheet.Bottom - Inset)}
        SheetTurn().TransformPoints(Corners)
        Return Corners
    End Function

    ' The sheet on its dark background, or, given a Blank colour, nothing but that colour.
    Sub DrawPhoto(ByVal Blank As Color)
        PhotoFile = Path.Combine(WorkFolder, "photo.png")
        Using Photo As New Bitmap(600, 800), Pen As Graphics = Graphics.FromImage(Photo)
            ' Only Color.Empty, the default of Start's optional argument, counts as no Blank: a
            ' Blank of (30, 30, 30) fills the same shade as the background but draws no sheet.
            Pen.Clear(If(Blank.IsEmpty, Color.FromArgb(30, 30, 30), Blank))
            If Blank.IsEmpty Then
                Pen.Transform = SheetTurn()
                Pen.FillRectangle(New SolidBrush(Color.FromArgb(235, 230, 215)), Sheet)
                For Row = -1 To 1
                    ' Three 240 x 6 bars at y = -140, -60 and 20, about 2.9% of the sheet's area;
                    ' their brightness (20 + 30 + 120) \ 3 = 56 counts as dark, and their G-B gap
                    ' of 90 counts as tinted in Shares.
                    Pen.FillRectangle(New SolidBrush(Color.FromArgb(20, 30, 120)), -120, Row * 80 - 60, 240, 6)
                Next
            End If
            ' PNG keeps every drawn colour exact, so Form1 reads the photo exactly as drawn.
            Photo.Save(PhotoFile, Imaging.ImageFormat.Png)
        End Using
    End Sub

    Sub SetField(ByVal Name As String, ByVal Value As Object)
        ' GetField returns Nothing for a name Form1 does not have, so a misspelt field fails here
        ' with a null reference.
        GetType(Form1).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Main, Value)
    End Sub

    ' Starts Form1 on a new photo as Form1_Load does once ConfirmActivation has passed, with the default sizes:
    ' the product-key check itself is not run, and nothing here passes it.
    Sub Start(Optional ByVal Blank As Color = Nothing)
        ' An empty stored list lets Form1 start from its default sizes, which the load test counts
        ' as 13.
        SaveSetting("Line", "Startup", "Sizes", "")
        DrawPhoto(Blank)
        Main = New Form1()
        ' The delegate must name the same method on the same instance, or RemoveEventHandler
        ' matches nothing and Show would still run Form1_Load.
        GetType(Form).GetEvent("Load").RemoveEventHandler(Main, [Delegate].CreateDelegate(GetType(EventHandler), Main, GetType(Form1).GetMethod("Form1_Load", BindingFlags.NonPublic Or BindingFlags.Instance)))
        SetField("LineColr", Color.DarkBlue)
        SetField("FndPtColr", Color.LightGreen)
        SetField("ChkPtColr", Color.Red)
        SetField("OutFileName", "out.jpg")
        SetField("CellSize", 30)
        SetField("SourceImageFileName", PhotoFile)
        Main.Show()
        SetField("FolderRoot", Application.StartupPath)
        ' Lets the shown form handle its pending messages before the photo is loaded into it.
        Application.DoEvents()
        Main.LoadImage()
    End Sub

    Function Ctl(ByVal Name As String) As Object
        ' Only the form's direct children are searched, and the result is late-bound, so callers
        ' use each control's members without a cast.
        Return Main.Controls(Name)
    End Function

    ' Answers the modal prompts to come, one reply each, as a user types it and presses Enter; Nothing cancels the prompt.
    Sub Answer(ByVal ParamArray Replies() As String)
        Dim Pending As New Queue(Of String)(Replies)
        ' A Windows Forms timer ticks on the UI thread even while a modal prompt runs its own
        ' message loop, so it can answer a prompt that PerformClick is still waiting on; it must
        ' therefore be started before the click.
        Dim Clock As New Timer With {.Interval = 300}
        AddHandler Clock.Tick, Sub()
                                   ' Main is not modal, so only a dialog with an accept button is
                                   ' picked; each tick answers at most one prompt.
                                   Dim Prompt As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(Shown) Shown.Modal AndAlso Shown.Visible AndAlso Shown.AcceptButton IsNot Nothing)
                                   If Prompt Is Nothing Then Exit Sub
                                   Dim Reply As String = Pending.Dequeue()
                                   ' The clock keeps running while replies remain, so a queue can
                                   ' span several clicks, as Answer(Nothing, Saved) does.
                                   If Pending.Count = 0 Then Clock.Stop()
                                   If Reply Is Nothing Then
                                       Prompt.CancelButton.PerformClick()
                                   Else
                                       Entry(Prompt).Text = Reply
                                       Prompt.AcceptButton.PerformClick()
                                   End If
                               End Sub
        Clock.Start()
    End Sub

    Shared Function Entry(ByVal Parent As Control) As Control
        For Each Child As Control In Parent.Controls
            ' AndAlso binds tighter than OrElse: any TextBox matches, but a ComboBox only when it
            ' is editable. The search is depth-first and returns the first match.
            If TypeOf Child Is TextBox OrElse TypeOf Child Is ComboBox AndAlso CType(Child, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then Return Child
            Dim Found As Control = Entry(Child)
            If Found IsNot Nothing Then Return Found
        Next
        Return Nothing
    End Function

    ' Clicks the photo where its pixel Spot is shown: the picture box zooms the whole photo into its middle.
    Sub ClickOn(ByVal Spot As PointF)
        Dim Box As PictureBox = Ctl("SourcePictureBox")
        ' The portrait photo fills the box's height and is centred across its width, so one scale
        ' serves both axes; a spot at x = -20 lands 20 * Scale left of the photo's left edge.
        Dim Scale As Double = Box.ClientSize.Height / 800
        Cursor.Position = Box.PointToScreen(New Point(CInt(Box.ClientSize.Width / 2 + (Spot.X - 300) * Scale), CInt(Spot.Y * Scale)))
        ' OnClick is protected and is reached by reflection; the cursor is moved first, so a
        ' handler that reads the cursor position sees the spot.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Box, {EventArgs.Empty})
    End Sub

    Shared Function Brightness(ByVal Shade As Color) As Integer
        ' Byte + Byte stays a Byte in VB and would overflow above 255, so R is widened first; the
        ' sheet colour gives (235 + 230 + 215) \ 3 = 226.
        Return (CInt(Shade.R) + Shade.G + Shade.B) \ 3
    End Function

    ' The shares of an image's pixels that are white, that are dark, and that are not gray.
    Shared Function Shares(ByVal ImageFile As String) As Double()
        Dim White As Integer, Dark As Integer, Tinted As Integer
        Using Picture As New Bitmap(ImageFile)
            For X = 0 To Picture.Width - 1
                For Y = 0 To Picture.Height - 1
                    Dim Shade As Color = Picture.GetPixel(X, Y)
                    If Math.Min(Math.Min(Shade.R, Shade.G), Shade.B) >= 250 Then White += 1
                    If Brightness(Shade) < 100 Then Dark += 1
                    ' A gap of up to 3 between channels is still gray, which leaves room for small
                    ' JPEG drift.
                    If Math.Max(Math.Abs(CInt(Shade.R) - Shade.G), Math.Abs(CInt(Shade.G) - Shade.B)) > 3 Then Tinted += 1
                Next
            Next
            ' In VB, / on Integers gives a Double, so these are fractions from 0 to 1.
            Return {White / Picture.Width / Picture.Height, Dark / Picture.Width / Picture.Height, Tinted / Picture.Width / Picture.Height}
        End Using
    End Function

    ' out.jpg holds the sheet straightened to 8.5 x 11 in whole cells: light inside and along every edge.
    Sub AssertStraightSheet()
        Using Cropped As New Bitmap(OutFile)
            ' A portrait 8.5 x 11 crop gives about 1.294; a landscape crop (about 0.77) or a
            ' skewed one falls outside.
            Assert.InRange(Cropped.Height / Cropped.Width, 1.2, 1.4)
            ' Both sides must be whole multiples of the 30-pixel CellSize set in Start.
            Assert.Equal(0, Cropped.Width Mod 30)
            Assert.Equal(0, Cropped.Height Mod 30)
            For Along = 0 To 99
                ' Integer division makes the last of the 100 samples exactly Width - 1 or Height -
                ' 1, so both corners are checked.
                Dim X As Integer = Along * (Cropped.Width - 1) \ 99, Y As Integer = Along * (Cropped.Height - 1) \ 99
                For Each Edge In {Cropped.GetPixel(X, 0), Cropped.GetPixel(X, Cropped.Height - 1), Cropped.GetPixel(0, Y), Cropped.GetPixel(Cropped.Width - 1, Y)}
                    ' The sheet is about 226 bright and the background 30, so any background left
                    ' along an edge fails here.
                    Assert.InRange(Brightness(Edge), 150, 255)
                Next
            Next
        End Using
        ' The three bars cover about 2.9% of the sheet, which this 1% to 10% range expects to
        ' survive the crop.
        Assert.InRange(Shares(OutFile)(1), 0.01, 0.1)
    End Sub

    Sub Align()
        Ctl("Button5").PerformClick()
        Assert.True(File.Exists(OutFile))
    End Sub

    <Fact>
    Sub AWrongProductKeyIsRefused()
        ' The form is only constructed, never shown, and ValidateKey is called directly.
        Assert.False(New Form1().ValidateKey("WRONGKEY12"))
    End Sub

    <Fact>
    Sub LoadingAPhotoListsTheSizesFindsTheSheetAndPicksItsSize()
        Start()
        Assert.Equal(13, Ctl("SizesListBox").Items.Count)
        Assert.Equal("Check", Ctl("SizesListBox").Items(12))
        Assert.StartsWith("8.5x11 Portrait,8.5x11|8.5x11 Landscape,11x8.5|", GetSetting("Line", "Startup", "Sizes"))
        Dim Found() As String = {"Point1XLabel", "Point1YLabel", "Point2XLabel", "Point2YLabel", "Point3XLabel", "Point3YLabel", "Point4XLabel", "Point4YLabel"}
        For Corner = 0 To 3
            ' The labels hold the found corners in the same clockwise order as SheetCorners, each
            ' within 10 pixels.
            Assert.InRange(Val(Ctl(Found(2 * Corner)).Text), SheetCorners(0)(Corner).X - 10, SheetCorners(0)(Corner).X + 10)
            Assert.InRange(Val(Ctl(Found(2 * Corner + 1)).Text), SheetCorners(0)(Corner).Y - 10, SheetCorners(0)(Corner).Y + 10)
        Next
        Assert.Equal("8.5x11 Portrait", Ctl("SizesListBox").SelectedItem)
        Assert.True(Ctl("Button5").Enabled)
    End Sub

    <Fact>
    Sub ChoosingASizeSetsItsWidthAndHeight()
        Start()
        ' Index 3 is the fourth stored size, 11x17 Landscape, stored as 17x11.
        Ctl("SizesListBox").SelectedIndex = 3
        Assert.Equal("17", Ctl("WidthTextBox").Text)
        Assert.Equal("11", Ctl("HeightTextBox").Text)
    End Sub

    <Fact>
    Sub NewSizeAddsASizeFromThreeAnswers()
        Start()
        ' Three prompts follow: the name, then the width, then the height.
        Answer("A5 Portrait", "5.8", "8.3")
        Ctl("Button6").PerformClick()
        ' The new size is appended after the last default, Check, and so becomes item 13.
        Assert.EndsWith("Check,6x2.75|A5 Portrait,5.8x8.3|", GetSetting("Line", "Startup", "Sizes"))
        Assert.Equal("A5 Portrait", Ctl("SizesListBox").Items(13))
        Ctl("SizesListBox").SelectedIndex = 13
        Assert.Equal("8.3", Ctl("HeightTextBox").Text)
    End Sub

    <Fact>
    Sub RemoveSizeDropsTheSelectedSize()
        Start()
        ' Index 2 is 11x17 Portrait; its landscape neighbour must survive the removal.
        Ctl("SizesListBox").SelectedIndex = 2
        Ctl("Button7").PerformClick()
        Assert.False(Ctl("SizesListBox").Items.Contains("11x17 Portrait"))
        Assert.Equal(12, Ctl("SizesListBox").Items.Count)
        Assert.Contains("|11x17 Landscape,17x11|", GetSetting("Line", "Startup", "Sizes"))
        Assert.DoesNotContain("11x17 Portrait", GetSetting("Line", "Startup", "Sizes"))
        ' A width that no stored size has: nothing matches, and every size stays.
        Dim Kept As String = GetSetting("Line", "Startup", "Sizes")
        Ctl("WidthTextBox").Text = "9"
        Ctl("Button7").PerformClick()
        Assert.Equal(Kept, GetSetting("Line", "Startup", "Sizes"))
        Assert.Equal(12, Ctl("SizesListBox").Items.Count)
    End Sub

    <Fact>
    Sub RotatePhotoTurnsThePhotoFileAndLoadsItAgain()
        Start()
        ' The 600 x 800 photo becomes 800 x 600, and the reload then picks the landscape size.
        Ctl("RotateButton").PerformClick()
        Using Turned As New Bitmap(PhotoFile)
            Assert.Equal(New Size(800, 600), Turned.Size)
        End Using
        Assert.Equal("800", Ctl("SourceImgWidthTextBox").Text)
        Assert.Equal("8.5x11 Landscape", Ctl("SizesListBox").SelectedItem)
    End Sub

    <Fact>
    Sub AlignSheetStraightensAndCropsTheSheet()
        Start()
        Align()
        AssertStraightSheet()
    End Sub

    <Fact>
    Sub FourClicksOnTheCornersCropTheSheet()
        Start()
        ' A 4-pixel inset puts each click just inside the sheet rather than on the background.
        For Each Corner In SheetCorners(4)
            ClickOn(Corner)
        Next
        AssertStraightSheet()
    End Sub

    <Fact>
    Sub ClicksBesideThePhotoAreNotCounted()
        Start()
        ' x = -20 lies left of the photo, so the point count stays at zero.
        ClickOn(New PointF(-20, 400))
        Assert.Equal("0", Ctl("PointCountLabel").Text)
        ClickOn(SheetCorners(4)(0))
        Assert.Equal("1", Ctl("PointCountLabel").Text)
    End Sub

    <Fact>
    Sub ColorWhitensTheBackgroundAndSavesWhereTheDialogSays()
        Dim Saved As String = Path.Combine(WorkFolder, "color.jpg")
        Start()
        Align()
        ' The first reply cancels the prompt from Button2; the second goes to the prompt that
        ' Button4 opens.
        Answer(Nothing, Saved)
        Ctl("Button2").PerformClick()
        ' The first save dialog was cancelled: the whitened sheet can still be saved.
        Assert.True(Ctl("Button4").Enabled)
        Ctl("Button4").PerformClick()
        ' Saving removes out.jpg from the startup folder.
        Assert.False(File.Exists(OutFile))
        Dim Result() As Double = Shares(Saved)
        Assert.InRange(Result(0), 0.8, 1)
        Assert.InRange(Result(1), 0.01, 0.1)
        Assert.InRange(Result(2), 0.01, 1)
    End Sub

    <Fact>
    Sub GrayWhitensTheBackgroundInGray()
        Dim Saved As String = Path.Combine(WorkFolder, "gray.jpg")
        Start()
        Align()
        Answer(Saved)
        Ctl("Button3").PerformClick()
        Dim Result() As Double = Shares(Saved)
        Assert.InRange(Result(0), 0.8, 1)
        Assert.InRange(Result(1), 0.01, 0.1)
        ' Gray output must have no pixel whose channels differ by more than 3.
        Assert.Equal(0, Result(2))
    End Sub

    <Fact>
    Sub NoCorrectionSavesOutJpgAsItIs()
        Dim Saved As String = Path.Combine(WorkFolder, "plain.jpg")
        Start()
        Align()
        Dim Cropped() As Byte = File.ReadAllBytes(OutFile)
        Answer(Saved)
        Ctl("Button4").PerformClick()
        ' Without correction, the saved file matches out.jpg byte for byte.
        Assert.Equal(Cropped, File.ReadAllBytes(Saved))
        Assert.False(File.Exists(OutFile))
    End Sub

    <Fact>
    Sub XEndsTheProgramAndRemovesOutJpg()
        Start()
        Align()
        Ctl("Button1").PerformClick()
        Assert.False(File.Exists(OutFile))
        Assert.DoesNotContain(Main, Application.OpenForms.Cast(Of Form)())
    End Sub

    <Fact>
    Sub APhotoWithNoSheetLeavesAlignSheetOff()
        ' One blank matches the sheet and one the background; neither has an edge between the two.
        For Each Blank In {Color.FromArgb(235, 230, 215), Color.FromArgb(30, 30, 30)}
            Start(Blank)
            Assert.False(Ctl("Button5").Enabled)
            Assert.True(Ctl("RotateButton").Enabled)
            ' Each pass closes its form before Start replaces Main, so Dispose only has the last
            ' one to close.
            Main.Close()
        Next
    End Sub

    <Fact>
    Sub LineIntersectionFindsWhereTwoLinesCross()
        ' This local shadows the field, which stays Nothing, so Dispose closes nothing.
        Dim Main As New Form1()
        ' y = x and y = 8 - x cross at (4, 4).
        Assert.Equal(4.0, Main.LineIntersectionX(0, 0, 8, 8, 0, 8, 8, 0))
        Assert.Equal(4.0, Main.LineIntersectionY(0, 0, 8, 8, 0, 8, 8, 0))
    End Sub
End Class
