''' <summary>
''' One test for the window's start and for each of its menu items, on an actor that each test makes
''' in a folder of its own: Bob, with two actions, two ways and two images (the first one 16x9, more
''' than one 64-byte chunk, with pixels in the transparent color), imported from a template through
''' ImportActor.
''' </summary>
Public Class InterfaceWindowTests
    Implements IDisposable

    ''' <summary>
    ''' A format string whose only placeholder, {0}, takes the image file names. The template's four
    ''' list lines are expected back in order as Walk-Left, Walk-Right, Jump-Left and Jump-Right by
    ''' the animation record lists view.
    ''' </summary>
    Private Const Template As String = "[Name]
Bob

[Actions]
Walk
Jump

[Ways]
Left
Right

[Transparent]
FFFFFFFF

[Palette]
0 0 0
F 0 0
0 F 0
0 0 F
8 8 8
F F 0
0 F F
F 0 F
4 4 4
8 0 0
0 8 0
0 0 8
C C C
8 8 0
0 8 8
F F F

[Images]
{0}

[Animation records]
# Record Image XSpeed XDirection YSpeed YDirection
0 0 3 right 2 up
1 1 4 left 0 down

[Animation record lists]
0 1 0
1 1 1
0 2 1
1 1 0
"
    ''' <summary>
    ''' The assembly name is expected as the window title, as the settings file's name and before
    ''' each message box text as "Title: ".
    ''' </summary>
    Private Shared ReadOnly Title As String = GetType(InterfaceWindow).Assembly.GetName.Name
    ''' <summary>
    ''' This is a fresh folder under the temp path. It stays the same for all steps of one test,
    ''' since the constructor and Dispose run on that test's instance.
    ''' </summary>
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N"))
    Private ReadOnly Window As InterfaceWindow

    ''' <summary>
    ''' Steps are ordered so that the settings file exists before the window is made, and the
    ''' bitmaps and template exist before any test imports them.
    ''' </summary>
    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
        ' Relative paths such as "Bob.txt", "Out/Bob.txt" and the settings file resolve inside
        ' Folder from here on.
        Environment.CurrentDirectory = Folder
        ' Opaque white, matching the template's [Transparent] entry, so that the white pixels
        ' drawn next use the transparent color.
        IO.File.WriteAllText(Title & ".ini", "FFFFFFFF")
        Window = New InterfaceWindow
        ' White where X+Y is divisible by 3, otherwise red left of column 8 and lime from it. For
        ' example, (0,0) is white, (1,0) is red and (9,1) is lime.
        Draw("Bob0.bmp", 16, 9, Function(X, Y) If((X + Y) Mod 3 = 0, Color.White, If(X < 8, Color.Red, Color.Lime)))
        ' Blue on the diagonal, (0,0) and (1,1), and grey 888888 elsewhere. Like red, lime and
        ' blue, this grey is one of the template's palette colors.
        Draw("Bob1.bmp", 4, 2, Function(X, Y) If(X = Y, Color.Blue, Color.FromArgb(&HFF888888)))
        IO.File.WriteAllText("Bob.txt", String.Format(Template, "Bob0.bmp" & vbLf & "Bob1.bmp"))
    End Sub

    ''' <summary>
    ''' The window is disposed before the folder, so nothing it holds is left behind.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Window.Dispose()
        ' The current directory is moved out of the folder before it is deleted.
        Environment.CurrentDirectory = IO.Path.GetTempPath
        IO.Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Pixel maps each (X, Y) to its color. The file goes into Folder whatever the current
    ''' directory is.
    ''' </summary>
    Private Sub Draw(ByVal Name As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Pixel As Func(Of Integer, Integer, Color))
        Using Image As New Bitmap(Width, Height)
            For X As Integer = 0 To Width - 1
                For Y As Integer = 0 To Height - 1
                    Image.SetPixel(X, Y, Pixel(X, Y))
                Next
            Next
            Image.Save(IO.Path.Combine(Folder, Name), Imaging.ImageFormat.Bmp)
        End Using
    End Sub

    ''' <summary>Clicks a menu item of the window and answers the dialogs that it opens.</summary>
    Private Function Click(ByVal Name As String, Optional ByVal Choice As Object = Nothing) As List(Of String)
        ' For a name such as "LoadActorMenu", Member finds the window's private field
        ' "_LoadActorMenu". Answer then answers each dialog the click opens with Choice.
        Return Answer(Sub() CType(Member(Window, "_" & Name), ToolStripMenuItem).PerformClick(), Choice)
    End Function

    ''' <summary>Loads Bob and shows it in a Display view.</summary>
    Private Function Display(ByVal Name As String) As String
        LoadBob()
        ' An empty list means no message box appeared and no dialog was cancelled.
        Assert.Empty(Click(Name))
        Return Shown
    End Function

    Private ReadOnly Property Shown As String
        Get
            ' The view text lives in the window's private data box.
            Return CType(Member(Window, "_DataBox"), TextBox).Text
        End Get
    End Property

    Private Function LoadBob() As String
        ' ImportActor writes the actor file from the template and returns its path. LoadBob then
        ' opens that file through the menu's file dialog.
        Dim ActorPath As String = ImportActor(IO.Path.Combine(Folder, "Bob.txt"))
        Assert.Empty(Click("LoadActorMenu", ActorPath))
        Return ActorPath
    End Function

    Private Shared Function Pixels(ByVal Path As String) As Integer()
        Using Image As New Bitmap(Path)
            ' Pixels are read row by row: I Mod Width is X and I \ Width is Y. With width 16, I =
            ' 17 is (1,1). Colors are turned into ARGB integers so arrays compare by value.
            Return Enumerable.Range(0, Image.Width * Image.Height).Select(Function(I) Image.GetPixel(I Mod Image.Width, I \ Image.Width).ToArgb).ToArray
        End Using
    End Function

    <Fact>
    Public Sub Start_TitlesAndSizesTheWindowAndReadsTheTransparentColor()
        ' Window was already made with white. Only the window created next reads this lime value.
        IO.File.WriteAllText(Title & ".ini", "FF00FF00")
        Using Started As New InterfaceWindow
            Assert.Equal(Title, Started.Text)
            ' Width and height are expected to be the working area divided by 1.1, rounded by
            ' CInt.
            Assert.Equal(CInt(Screen.PrimaryScreen.WorkingArea.Width / 1.1), Started.Width)
            Assert.Equal(CInt(Screen.PrimaryScreen.WorkingArea.Height / 1.1), Started.Height)
        End Using
        ' After the new window reads the settings file, the transparent color is opaque lime.
        Assert.Equal(&HFF00FF00, TransparentColor().ToArgb)
    End Sub

    <Fact>
    Public Sub Information_ShowsTheDescriptionUnderProgramInformation()
        Dim Version As String = GetType(InterfaceWindow).Assembly.GetName.Version.ToString
        ' Information opens exactly one message box, with this text.
        Assert.Equal({Title & " v" & Version & " - by: Games graphics and media: Views, exports and imports actor files."}, Click("InformationMenu"))
    End Sub

    <Fact>
    Public Sub Transparency_IsSavedAndExportDrawsIndexZeroInIt()
        LoadBob()
        ' The color dialog is answered with magenta. The settings file then holds its ARGB value
        ' as eight hex digits.
        Assert.Empty(Click("TransparencyMenu", Color.Magenta))
        Assert.Equal("FFFF00FF", IO.File.ReadAllText(Title & ".ini"))
        IO.Directory.CreateDirectory("Out")
        Assert.Empty(Click("ExportActorMenu", IO.Path.Combine(Folder, "Out")))
        Assert.Contains("[Transparent]" & vbLf & "FFFF00FF" & vbLf, IO.File.ReadAllText("Out/Bob.txt"))
        ' Pixel (0,0) was white in the source, since 0+0 is divisible by 3. It is expected in the
        ' new transparent color, magenta.
        Assert.Equal(Color.Magenta.ToArgb, Pixels("Out/Bob0.bmp")(0))
    End Sub

    <Fact>
    Public Sub Close_EndsTheProgram()
        ' The program runs as its own process, with Folder as its working directory.
        Dim Program As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(InterfaceWindow).Assembly.Location & """") With {.WorkingDirectory = Folder, .UseShellExecute = False})
        ' xdotool waits for a window whose name is exactly Title, focuses it and sends Alt+F4. The
        ' anchors exclude titles that carry an actor path.
        Using Keys As Process = Process.Start("xdotool", "search --sync --name ""^" & Title & "$"" windowfocus --sync key alt+F4")
            ' Both processes are killed if they hang, before the asserts, so a failure leaves none
            ' running.
            Dim Exited As Boolean = Program.WaitForExit(30000)
            If Not Exited Then Program.Kill()
            If Not Keys.WaitForExit(5000) Then Keys.Kill()
            Assert.True(Exited)
            Assert.Equal(0, Program.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub LoadActor_PutsThePathInTheTitleAndShowsGeneralInformation()
        Dim ActorPath As String = LoadBob()
        Assert.Equal(Title & " - " & ActorPath, Window.Text)
        Assert.StartsWith("General information:", Shown)
    End Sub

    <Fact>
    Public Sub DisplayAnimationRecordsLists_ShowsRecordCountAndLoopOfEachActionAndWay()
        ' There is one row per action and way, with each way's record, count and loop taken from
        ' the matching template list line.
        Assert.Equal("Animation record lists:

Action:                Record:    Count:     Loop:
Walk
   Left                    0         1         0
   Right                   1         1         1
Jump
   Left                    0         2         1
   Right                   1         1         0
", Display("DisplayAnimationRecordListsMenu"))
    End Sub

    <Fact>
    Public Sub DisplayAnimationRecords_ShowsImageSpeedsAndDirections()
        ' Columns are fixed width, and the trailing spaces after each direction are part of the
        ' expected text.
        Assert.Equal("Animation records:
        Record:         Image:       X Speed:   X Direction:       Y Speed:   Y Direction:
              0              0              3   right                     2   up          
              1              1              4   left                      0   down        
", Display("DisplayAnimationRecordsMenu"))
    End Sub

    <Fact>
    Public Sub DisplayGeneralInformation_ShowsPathNameAndCounts()
        Dim ActorPath As String = LoadBob()
        Assert.Empty(Click("DisplayGeneralInformationMenu"))
        Assert.Equal("General information:
-Path: " & ActorPath & "
-Name: -- Bob\Nxxxxx
-Actions: 2
-Images: 2
-Ways: 2", Shown)
    End Sub

    <Fact>
    Public Sub DisplayImageData_ShowsTheStoredBytesInChunks()
        ' Image 0 is 74 bytes. Its data starts with this chunk line.
        Assert.StartsWith("Image data:

Image #0 - Size: 74
3F 01 10 11 01 20 22 02 20 11 01 10 11 02 20 22 02 10 11 01 ", Display("DisplayImageDataMenu"))
        Assert.Contains(" 20 22 02 07 10 11 01 10 22 02 20 22 
", Shown)
        Assert.EndsWith("
Image #1 - Size: 5
03 34 44 43 44 
", Shown)
    End Sub

    <Fact>
    Public Sub DisplayImageList_ShowsEachImagesRecord()
        ' The expected bytes per row are half the width: 8 for 16 and 2 for 4.
        Assert.Equal("Image records:
          Image:         Offset:           Size:  Bytes Per Row:          Width:         Height:
               0             217              74               8              16               9
               1             293               5               2               4               2
", Display("DisplayImageListMenu"))
    End Sub

    <Fact>
    Public Sub DisplayMenuItems_ShowsTheActionAndWayEntries()
        Assert.Equal("Actions:
--Walk\N25600
--Jump\N25601

Ways:
--Left\N28160
--Right\N28161", Display("DisplayMenuItemsMenu"))
    End Sub

    <Fact>
    Public Sub DisplayPalette_ShowsTheSixteenColors()
        ' Each template palette digit is expected doubled. For example, "F 0 0" shows as "FF 00
        ' 00" and "8 8 8" shows as "88 88 88".
        Assert.StartsWith("The actor's palette:

I: R: G: B:
 0 00 00 00
 1 FF 00 00
 2 00 FF 00
 3 00 00 FF
 4 88 88 88
", Display("DisplayPaletteMenu"))
        Assert.EndsWith("
14 00 88 88
15 FF FF FF
", Shown)
    End Sub

    <Fact>
    Public Sub ExportActor_WritesATemplateAndBitmapsThatImportToTheSameActor()
        Dim ActorPath As String = LoadBob()
        IO.Directory.CreateDirectory("Out")
        Assert.Empty(Click("ExportActorMenu", IO.Path.Combine(Folder, "Out")))
        ' Export must give back the source pixels, including the white ones, since the transparent
        ' color is still white.
        Assert.Equal(Pixels("Bob0.bmp"), Pixels("Out/Bob0.bmp"))
        Assert.Equal(Pixels("Bob1.bmp"), Pixels("Out/Bob1.bmp"))
        ' Importing the exported template writes Bob.act beside it. That file must match the first
        ' actor byte for byte.
        Assert.Equal(IO.Path.Combine(Folder, "Out", "Bob.act"), ImportActor(IO.Path.Combine(Folder, "Out", "Bob.txt")))
        Assert.Equal(IO.File.ReadAllBytes(ActorPath), IO.File.ReadAllBytes("Out/Bob.act"))
    End Sub

    <Fact>
    Public Sub ImportActor_WritesTheActorBesideTheTemplateAndShowsIt()
        Assert.Empty(Click("ImportActorMenu", IO.Path.Combine(Folder, "Bob.txt")))
        ' The title shows the actor file written in the template's folder.
        Assert.Equal(Title & " - " & IO.Path.Combine(Folder, "Bob.act"), Window.Text)
        Assert.True(IO.File.Exists("Bob.act"))
        Assert.Contains("-Name: -- Bob\Nxxxxx", Shown)
    End Sub

    <Fact>
    Public Sub WithNoActorLoaded_ViewsAndExportOnlySayNoActorHasBeenLoaded()
        LoadBob()
        ' Six bytes that the loader must refuse.
        IO.File.WriteAllBytes("Bad.act", {0, 1, 2, 3, 4, 5})
        ' Loading the bad file is expected to leave no actor loaded, so every view below finds
        ' none.
        Assert.Equal(Title & ": Invalid actor file.", Click("LoadActorMenu", IO.Path.Combine(Folder, "Bad.act"))(0))
        ' The view text is captured after the failed load, to prove the views below leave it
        ' untouched.
        Dim Before As String = Shown
        For Each Name As String In {"DisplayAnimationRecordListsMenu", "DisplayAnimationRecordsMenu", "DisplayGeneralInformationMenu", "DisplayImageDataMenu", "DisplayImageListMenu", "DisplayMenuItemsMenu", "DisplayPaletteMenu", "ExportActorMenu"}
            ' Folder is passed so that a folder dialog, if one opened, would be answered rather
            ' than reported as cancelled. Exactly one message is expected.
            Assert.Equal({Title & ": No actor has been loaded."}, Click(Name, Folder))
        Next
        Assert.Equal(Before, Shown)
    End Sub

    <Fact>
    Public Sub ImportActor_RefusesImagesBeforeThePaletteAndAShortPalette()
        IO.File.WriteAllText("Bob.txt", "[Images]" & vbLf & "Bob0.bmp" & vbLf & vbLf & "[Palette]" & vbLf & "0 0 0")
        ' An unchanged title and no Bob.act show that nothing was imported.
        Assert.Equal({Title & ": The palette must precede the image list."}, Click("ImportActorMenu", IO.Path.Combine(Folder, "Bob.txt")))
        Assert.Equal(Title, Window.Text)
        Assert.False(IO.File.Exists("Bob.act"))
        IO.File.WriteAllText("Bob.txt", "[Name]" & vbLf & "Bob" & vbLf & vbLf & "[Palette]" & vbLf & "0 0 0" & vbLf & vbLf)
        ' ImportActor is called directly inside Answer, so its message box is answered too.
        Assert.Equal({Title & ": 16 colors expected in the palette."}, Answer(Sub() ImportActor(IO.Path.Combine(Folder, "Bob.txt"))))
        Assert.False(IO.File.Exists("Bob.act"))
    End Sub

    <Fact>
    Public Sub ImportActor_PassesAnErrorToHandleErrorAndGoesOnAfterOk()
        IO.File.WriteAllText("Bob.txt", String.Format(Template, "Missing.bmp"))
        Dim Messages As List(Of String) = Click("ImportActorMenu", IO.Path.Combine(Folder, "Bob.txt"))
        Assert.Single(Messages)
        ' The one message box carries text starting with "System.". After OK, the import ends
        ' without an actor file.
        Assert.StartsWith(Title & ": System.", Messages(0))
        Assert.Equal(Title, Window.Text)
        Assert.False(IO.File.Exists("Bob.act"))
    End Sub

    <Fact>
    Public Sub OddWidthImage_HoldsBytesPerRowBytesARowAndExportsWithTheSamePixels()
        ' Blue where X = 4 - 4Y, which is (4,0) and (0,1), and red elsewhere.
        Draw("Odd.bmp", 5, 2, Function(X, Y) If(X = 4 - 4 * Y, Color.Blue, Color.Red))
        IO.File.WriteAllText("Bob.txt", String.Format(Template, "Odd.bmp"))
        Assert.Empty(Click("ImportActorMenu", IO.Path.Combine(Folder, "Bob.txt")))
        ' Width 5 is expected to take 3 bytes per row, half the width rounded up.
        Assert.Equal(3, ActorImageRecords()(0).BytesPerRow)
        Assert.Empty(Click("DisplayImageDataMenu"))
        Assert.EndsWith("Image #0 - Size: 7" & vbLf & "05 11 11 30 31 11 10 " & vbLf, Shown)
        IO.Directory.CreateDirectory("Out")
        Assert.Empty(Click("ExportActorMenu", IO.Path.Combine(Folder, "Out")))
        ' Exported pixels must match the 5-pixel-wide source exactly.
        Assert.Equal(Pixels("Odd.bmp"), Pixels("Out/Bob0.bmp"))
    End Sub

End Class
