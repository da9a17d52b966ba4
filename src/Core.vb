Option Explicit On
Option Infer Off
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Drawing.Imaging

Public Module CoreModule

#Region "TYPE DECLARATIONS"

''' <summary>
''' Decoded form of a six-byte animation record; the speeds are magnitudes from UnsignByte and the
''' directions are the raw DownRight or UpLeft byte, which DirectionName turns into text.
''' </summary>
Public Structure AnimationRecordStr
    ''' <summary>
    ''' Third byte of the stored record, written under the Image column on export.
    ''' </summary>
    Dim ImageRecord As Integer
    Dim XDirection As Integer
    Dim XSpeed As Integer
    Dim YDirection As Integer
    Dim YSpeed As Integer
End Structure
''' <summary>
''' Image built by ImportActor before layout: Data holds the Compress output, a two-byte length
''' followed by chunks, and BytesPerRow is half the width rounded up because two pixels share one
''' byte.
''' </summary>
Public Structure ImportedImageStr
    Dim BytesPerRow As Integer
    Dim Data As List(Of Byte)
    Dim Height As Integer
    Dim Width As Integer
End Structure
''' <summary>
''' Fields of a 14-byte image record; DataOffset is an absolute file position of the coded stream,
''' not relative to BaseOffset, and Width is one less than BytesPerRow * 2 when the width is odd.
''' </summary>
Public Structure ImageRecordStr
    Dim BytesPerRow As Integer
    Dim DataOffset As Integer
    Dim Height As Integer
    Dim Width As Integer
End Structure
''' <summary>
''' Action and way strings as stored, still carrying their prefix and backslash suffix; MenuItemName
''' strips those for display.
''' </summary>
Public Structure MenuItemsStr
    Dim Actions As List(Of String)
    Dim Ways As List(Of String)
End Structure

#End Region

#Region "GLOBAL ENUMERATIONS"

''' <summary>
''' Byte positions of header fields. The fields named *Offset, except BaseOffset, hold four-byte
''' offsets relative to BaseOffset, ImageCount and ImageRecordsSize are four-byte values,
''' ActionCount and WayCount are two-byte counts, Palette starts 32 palette bytes and ImageRecords
''' is where the 14-byte image records begin. ImportActor writes the header in exactly this order,
''' so changing a value here means changing that writer too.
''' </summary>
Public Enum LocationsE
    ActionCount = 62
    ActionMenuOffset = 64
    ActorNameOffset = 58
    AnimationCount1Offset = 50
    AnimationCount2Offset = 54
    AnimationRecordListOffset = 46
    ''' <summary>
    ''' Not a field but the amount GetOffset adds to stored offsets; a stored action menu offset of
    ''' 52 means absolute byte 127.
    ''' </summary>
    BaseOffset = 75
    EndOfMenuOffset = 74
    ImageCount = 36
    ImageRecords = 80
    ImageRecordsSize = 42
    Palette = 4
    ''' <summary>
    ''' Byte 0 is a zero written by ImportActor, so the signature starts at 1.
    ''' </summary>
    Signature = 1
    WayCount = 68
    WayMenuOffset = 70
End Enum
''' <summary>
''' Selects which half of a byte GetNibble returns; palette and pixel bytes pack two 4-bit values
''' each.
''' </summary>
Public Enum NibblesE
    HighNibble
    LowNibble
End Enum

#End Region

#Region "GLOBAL CONSTANTS"

''' <summary>
''' Action strings are stored as the prefix, the name, this suffix and a two-digit index, so a first
''' action Walk becomes --Walk\N25600; MenuItemName later cuts at the backslash and drops the two
''' prefix characters.
''' </summary>
Public Const ActionSuffix As String = "\N256"
Public Const ActionWayPrefix As String = "--"
''' <summary>
''' Bytes per animation record, in the order YSpeed, YDirection, image, a zero byte, XSpeed,
''' XDirection.
''' </summary>
Public Const AnimationRecordLength As Integer = 6
''' <summary>
''' Each record list item is two bytes, a zero and then the value.
''' </summary>
Public Const AnimationRecordListItemLength As Integer = 2
''' <summary>
''' Sixteen serves as the number of palette entries, the multiplier that moves a nibble into the
''' high half of a byte, and the radix for the hex conversions.
''' </summary>
Public Const ColorDepth As Integer = 16
Public Const ColorLength As Integer = 2
''' <summary>
''' Direction bytes: 0 means right on the X axis and down on the Y axis, 255 means left or up; a
''' speed whose direction is UpLeft is stored as 256 minus the speed.
''' </summary>
Public Const DownRight As Byte = 0
Public Const ImageRecordLength As Integer = 14
''' <summary>
''' The actor name is stored as this prefix, the name, NameSuffix and a zero delimiter; ExportImages
''' relies on the space and the backslash to cut the name back out.
''' </summary>
Public Const NamePrefix As String = "-- "
Public Const NameSuffix As String = "\Nxxxxx"
''' <summary>
''' Index 0 is drawn in TransparentColor on export and is the index written for transparent pixels
''' on import.
''' </summary>
Public Const TransparentIndex As Byte = 0
Public Const UpLeft As Byte = 255
''' <summary>
''' Way strings get this suffix plus an unpadded index, so a first way Ahead becomes --Ahead\N28160.
''' </summary>
Public Const WaySuffix As String = "\N2816"

#End Region

#Region "GLOBAL READ-ONLY VARIABLES"

''' <summary>
''' Zero character ending every stored string; Char.IsControl treats it as a control character, so
''' the string readers skip it while still using it to split items.
''' </summary>
Public ReadOnly Delimiter As Char = Convert.ToChar(Byte.MinValue)
''' <summary>
''' Three bytes expected at LocationsE.Signature; ActorData rejects a file without them, and
''' ImportActor writes them after a leading zero byte.
''' </summary>
Public ReadOnly Signature As Byte() = New Byte() {&H10, Asc("F"), Byte.MinValue}
''' <summary>
''' ImportActor turns tabs into spaces before collapsing runs of spaces, so columns may be separated
''' by either.
''' </summary>
Public ReadOnly TAB As String = Convert.ToChar(9)

#End Region

#Region "GLOBAL FUNCTIONS"

''' <summary>
''' Returns three planes of per-action, per-way values indexed (plane, action, way); the export
''' labels the planes Record, Count and Loop. The array persists across calls, is an empty array
''' until the first refresh, and is rebuilt only on Refresh, which ActorData triggers after loading
''' a file.
''' </summary>
Public Function ActorAnimationRecordLists(Optional ByVal Refresh As Boolean = False) As Integer(,,)
    Static Lists As Integer(,,) = New Integer(,,) {}
    Try
        Dim Offset As Integer
        If Refresh Then
            ' Upper bounds are counts minus one, so an actor with 4 actions and 2 ways gets a 3 x
            ' 4 x 2 array.
            ReDim Lists(2, GetWord(LocationsE.ActionCount) - 1, _
                GetWord(LocationsE.WayCount) - 1)
            With Lists
                ' The three planes are stored one after another, each action-major with ways
                ' innermost, which is the order the nested loops walk.
                Offset = GetOffset(LocationsE.AnimationRecordListOffset)
                For OneField As Integer = .GetLowerBound(0) To .GetUpperBound(0)
                    For OneAction As Integer = .GetLowerBound(1) To .GetUpperBound(1)
                        For OneWay As Integer = .GetLowerBound(2) To .GetUpperBound(2)
                            ' Each two-byte item keeps its value in the second byte, so only
                            ' Offset + 1 is read; with 4 actions and 2 ways each plane spans 16
                            ' bytes.
                            Lists(OneField, OneAction, OneWay) = ActorData()(Offset + 1)
                            Offset += AnimationRecordListItemLength
                        Next
                    Next
                Next
            End With
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Lists
End Function
''' <summary>
''' Records sit between the end of the image records and the start of the record lists; a record is
''' read only if it starts at least six bytes before the lists.
''' </summary>
Public Function ActorAnimationRecords(Optional ByVal Refresh As Boolean = False) As List(Of AnimationRecordStr)
    Static Animations As New List(Of AnimationRecordStr)
    Try
        Dim EndOffset As Integer
        Dim Offset As Integer
        If Refresh Then
            Animations.Clear()
            ' ImageRecordsSize is a byte length, not an offset, so it is added to the absolute
            ' start of the image records.
            Offset = LocationsE.ImageRecords + GetDWord(LocationsE.ImageRecordsSize)
            EndOffset = GetOffset(LocationsE.AnimationRecordListOffset) - AnimationRecordLength
            Do While Offset <= EndOffset
                With Animations
                    ' The fourth byte is skipped. Speeds go through UnsignByte, so a stored 253
                    ' with direction 255 reads back as 3.
                    .Add(New AnimationRecordStr With { _
                        .YSpeed = UnsignByte(ActorData()(Offset)), _
                        .YDirection = ActorData()(Offset + 1), _
                        .ImageRecord = ActorData()(Offset + 2), _
                        .XSpeed = UnsignByte(ActorData()(Offset + 4)), _
                        .XDirection = ActorData()(Offset + 5)})
                End With
                Offset += AnimationRecordLength
            Loop
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Animations
End Function
''' <summary>
''' Holds the loaded file in a Static array that every reader in the module goes through. Called
''' with no argument it returns the cached bytes; called with a path it reads the file and, if the
''' signature matches, stores the path and rebuilds the six cached sections. Because ActorPath is
''' ByRef, passing a variable holding Nothing hands back the stored path.
''' </summary>
Public Function ActorData(Optional ByRef ActorPath As String = Nothing) As Byte()
    Static Data(-1) As Byte
    Static Path As String
    Try
        ' Comparing with Nothing is also true for an empty string, so an empty path reads nothing
        ' and just reports the current one.
        If ActorPath = Nothing Then
            ActorPath = Path
        Else
            ' Data is replaced before the signature check because GetBytes reads through
            ' ActorData(), so the check and the refreshes below see the new file.
            Data = System.IO.File.ReadAllBytes(ActorPath)
            If BytesMatch(GetBytes(LocationsE.Signature, Signature.Length), Signature) Then
                Path = ActorPath
                ActorAnimationRecordLists(True)
                ActorAnimationRecords(True)
                ActorImageRecords(True)
                ActorMenuItems(True)
                ActorName(True)
                ActorPalette(True)
            Else
                MessageBox.Show("Invalid actor file.", My.Application.Info.Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' A rejected file leaves Data empty and Path unchanged.
                Data = {}
            End If
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Data
End Function
''' <summary>
''' The number of records comes from ImageRecordsSize divided into 14-byte steps, not from the
''' ImageCount field; a size of 28 gives records at 80 and 94.
''' </summary>
Public Function ActorImageRecords(Optional ByVal Refresh As Boolean = False) As List(Of ImageRecordStr)
    Static Images As New List(Of ImageRecordStr)
    Try
        Dim EndOffset As Integer
        Dim Offset As Integer = LocationsE.ImageRecords
        If Refresh Then
            Images.Clear()
            EndOffset = LocationsE.ImageRecords + (GetDWord(LocationsE.ImageRecordsSize) - ImageRecordLength)
            Do While Offset <= EndOffset
                With Images
                    ' Within a record: data offset in bytes 0-3, bytes per row in 4-5, height in
                    ' 6-7, width in 8-9, then four zero bytes.
                    .Add(New ImageRecordStr With { _
                        .DataOffset = GetDWord(Offset), _
                        .Width = GetWord(Offset + 8), _
                        .Height = GetWord(Offset + 6), _
                        .BytesPerRow = GetWord(Offset + 4)})
                End With
                Offset += ImageRecordLength
            Loop
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Images
End Function
''' <summary>
''' Splits the action and way areas into strings at each zero delimiter. Both scans include their
''' end offsets, and only printable characters are collected, so zero bytes never become part of an
''' item.
''' </summary>
Public Function ActorMenuItems(Optional ByVal Refresh As Boolean = False) As MenuItemsStr
    Static MenuItems As New MenuItemsStr With {.Actions = New List(Of String), _
        .Ways = New List(Of String)}
    Try
        Dim Item As Char = Nothing
        Dim Offset As Integer
        Dim OffsetEnd As Integer
        Dim Text As String = Nothing
        If Refresh Then
            With MenuItems
                .Actions.Clear()
                Offset = GetOffset(LocationsE.ActionMenuOffset)
                OffsetEnd = GetOffset(LocationsE.WayMenuOffset)
                Do While Offset <= OffsetEnd
                    Item = Convert.ToChar(ActorData()(Offset))
                    If Not Char.IsControl(Item) Then
                        Text &= Item
                    End If
                    ' An item is added only when a delimiter follows collected text, so
                    ' consecutive zero bytes never create empty entries; Text carries over between
                    ' the two loops and is cleared after each item.
                    If Item = Delimiter AndAlso Text IsNot Nothing Then
                        .Actions.Add(Text)
                        Text = Nothing
                    End If
                    Offset += 1
                Loop
                .Ways.Clear()
                Offset = GetOffset(LocationsE.WayMenuOffset)
                OffsetEnd = GetOffset(LocationsE.EndOfMenuOffset)
                Do While Offset <= OffsetEnd
                    Item = Convert.ToChar(ActorData()(Offset))
                    If Not Char.IsControl(Item) Then
                        Text &= Item
                    End If
                    If Item = Delimiter AndAlso Text IsNot Nothing Then
                        .Ways.Add(Text)
                        Text = Nothing
                    End If
                    Offset += 1
                Loop
            End With
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return MenuItems
End Function
''' <summary>
''' Collects the printable characters from the name offset to the action menu offset inclusive, so
''' the zero byte ImportActor places before the name and the name's own delimiter are dropped. The
''' result keeps the stored prefix and suffix, such as -- Hero\Nxxxxx, which MenuItemName and
''' ExportImages cut away.
''' </summary>
Public Function ActorName(Optional ByVal Refresh As Boolean = False) As String
    Static Name As String
    Try
        Dim Item As Char = Nothing
        If Refresh Then
            Name = Nothing
            Dim Offset As Integer = GetOffset(LocationsE.ActorNameOffset)
            Dim OffsetEnd As Integer = GetOffset(LocationsE.ActionMenuOffset)
            Do While Offset <= OffsetEnd
                Item = Convert.ToChar(ActorData()(Offset))
                If Not Char.IsControl(Item) Then
                    Name &= Item
                End If
                Offset += 1
            Loop
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Name
End Function
''' <summary>
''' Decodes 16 two-byte entries from byte 4: the first byte carries green in its high nibble and
''' blue in its low nibble, the second carries red in its low nibble.
''' </summary>
Public Function ActorPalette(Optional ByVal Refresh As Boolean = False) As List(Of System.Drawing.Color)
    Static Colors As New List(Of System.Drawing.Color)
    Try
        Dim Blue As Integer = Nothing
        Dim Green As Integer = Nothing
        Dim Red As Integer = Nothing
        If Refresh Then
            Colors.Clear()
            ' Positions 4, 6, ..., 34 give exactly 16 entries, ending at byte 35 just before
            ' ImageCount.
            For OneLocation As Integer = LocationsE.Palette To 34 Step ColorLength
                Blue = GetNibble(OneLocation, NibblesE.LowNibble)
                Green = GetNibble(OneLocation, NibblesE.HighNibble)
                Red = GetNibble(OneLocation + 1, NibblesE.LowNibble)
                ' v * 16 + v stretches a 4-bit value over the full 0-255 range, so A gives 170 and
                ' F gives 255.
                Blue = (Blue * ColorDepth) + Blue
                Green = (Green * ColorDepth) + Green
                Red = (Red * ColorDepth) + Red
                Colors.Add(System.Drawing.Color.FromArgb(Red, Green, Blue))
            Next
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Colors
End Function
''' <summary>
''' Arrays of different length never match, which also covers the empty array GetBytes returns when
''' the file is too short.
''' </summary>
Public Function BytesMatch(ByVal Bytes1() As Byte, ByVal Bytes2() As Byte) As Boolean
    Dim Result As Boolean = Nothing
    Try
        If Bytes1.Length = Bytes2.Length Then
            Result = True
            For Byte1 As Integer = Bytes1.GetLowerBound(0) To Bytes1.GetUpperBound(0)
                If Bytes1(Byte1) <> Bytes2(Byte1) Then
                    Result = False
                    Exit For
                End If
            Next
        Else
            Result = False
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Result
End Function
''' <summary>
''' Returns the absolute red, green and blue differences between the colour's channels reduced to 4
''' bits and palette entry GBRIndex, using the byte layout ActorPalette reads. Red 200 reduces to
''' 12, so against a palette red of 10 the first result is 2. An index whose second byte lies past
''' the end of Palette leaves all three differences at 0.
''' </summary>
Public Function CompareColors(ByVal ARGB As System.Drawing.Color, ByVal GBRIndex As Integer, _
    ByVal Palette() As Byte) As Integer()
    Dim Result(2) As Integer
    Try
        ' Each entry is two bytes, so index 5 starts at byte 10.
        GBRIndex *= ColorLength
        If Not GBRIndex + 1 > Palette.GetUpperBound(0) Then
            Result(0) = Math.Abs((ARGB.R \ ColorDepth) - Palette(GBRIndex + 1))
            Result(1) = Math.Abs((ARGB.G \ ColorDepth) - ((Palette(GBRIndex) And &HF0) \ ColorDepth))
            Result(2) = Math.Abs((ARGB.B \ ColorDepth) - (Palette(GBRIndex) And &HF))
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Result
End Function
''' <summary>
''' Splits the index bytes into chunks of at most 64, each preceded by its length minus one, so
''' every chunk header is 0 to 63, the literal-run range ExportImages decodes. The stream is
''' prefixed with its own byte length as a two-byte little-endian word. For 100 bytes this gives
''' header 63 and 64 bytes, then header 35 and 36 bytes, 102 bytes in all, prefixed 102, 0; empty
''' input yields just 0, 0.
''' </summary>
Public Function Compress(ByVal Indexes() As Byte) As Byte()
    Dim Compressed As New List(Of Byte)
    Try
        Dim Chunk As New List(Of Byte)
        Dim Chunks As New List(Of Byte)
        Dim Offset As Integer
        Do While Offset < Indexes.Count
            Chunk.Add(Indexes(Offset))
            ' The last index closes a partial chunk so no bytes are left behind.
            If Chunk.Count = 64 OrElse _
                    Offset = Indexes.Count - 1 Then
                Chunks.Add(Convert.ToByte(Chunk.Count - 1))
                Chunks.AddRange(Chunk)
                Chunk.Clear()
            End If
            Offset += 1
        Loop
        Compressed.AddRange(ToLittleEndian(Chunks.Count, 2))
        Compressed.AddRange(Chunks)
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Compressed.ToArray
End Function
''' <summary>
''' Only the two direction bytes have names; the same byte means right or down, and left or up,
''' depending on IsHorizontal.
''' </summary>
Public Function DirectionName(ByVal Direction As Integer, Optional ByVal IsHorizontal As Boolean = False) As String
    Dim Name As String = Nothing
    Try
        If Direction = DownRight AndAlso IsHorizontal Then Name = "right"
        If Direction = DownRight AndAlso Not IsHorizontal Then Name = "down"
        If Direction = UpLeft AndAlso IsHorizontal Then Name = "left"
        If Direction = UpLeft AndAlso Not IsHorizontal Then Name = "up"
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    'Return the unknown symbol if direction is unknown
    Return If(Name IsNot Nothing, Name, "?")
End Function
''' <summary>
''' Writes the loaded actor as a sectioned text file that ImportActor can read back: name, actions,
''' ways, transparent colour, palette, image file names, animation records and record lists. Column
''' header and action or way label lines begin with #, so the importer drops them. The images are
''' saved through ExportImages while the text is built, and the text file is written last, named
''' after the actor.
''' </summary>
Public Sub ExportActor(ByVal ExportPath As String)
    Try
        Dim OneAction As Integer
        Dim AnimationRecordItem As AnimationRecordStr
        Dim Record As Integer
        ' Reads the cached sections without refreshing, so ActorData must already have loaded a
        ' file.
        Dim AnimationRecordLists As Integer(,,) = ActorAnimationRecordLists()
        Dim AnimationRecordListItem As Integer
        Dim Blue As Integer
        Dim Data As String = Nothing
        Dim Green As Integer
        Dim Red As Integer
        Dim OneWay As Integer
        Dim ImageNames() As String
        Dim MenuItems As MenuItemsStr = ActorMenuItems()
        Dim Result As String
        'Export file data
        Data &= "[Name]" & Environment.NewLine
        Data &= MenuItemName(ActorName) & Environment.NewLine
        'Export action names
        Data &= Environment.NewLine
        Data &= "[Actions]"
        Array.ForEach(Of String)(MenuItems.Actions.ToArray, _
            Sub(Item) Data &= Environment.NewLine & MenuItemName(Item))
        'Export way names
        Data &= Environment.NewLine & Environment.NewLine
        Data &= "[Ways]"
        Array.ForEach(Of String)(MenuItems.Ways.ToArray, _
            Sub(Item) Data &= Environment.NewLine & MenuItemName(Item))
        'Export transparent color
        Data &= Environment.NewLine & Environment.NewLine
        Data &= "[Transparent]" & Environment.NewLine
        ' Written as the full ARGB value in hex; the importer forces the alpha byte to FF when
        ' reading it back.
        Data &= TransparentColor.ToArgb.ToString("X") & Environment.NewLine
        'Export palette index list
        Data &= Environment.NewLine
        Data &= "[Palette]" & Environment.NewLine
        ' Unlike ActorPalette this writes the raw 4-bit values, red then green then blue, so bytes
        ' 5A 0C export as C 5 A.
        For OneColor As Integer = LocationsE.Palette To 34 Step ColorLength
            Blue = GetNibble(OneColor, NibblesE.LowNibble)
            Green = GetNibble(OneColor, NibblesE.HighNibble)
            Red = GetNibble(OneColor + 1, NibblesE.LowNibble)
            Data &= Red.ToString("X") & " "
            Data &= Green.ToString("X") & " "
            Data &= Blue.ToString("X") & Environment.NewLine
        Next
        'Export image list
        Data &= Environment.NewLine
        Data &= "[Images]" & Environment.NewLine
        ImageNames = ExportImages(ExportPath)
        For Each Result In ImageNames
            Data &= Result & Environment.NewLine
        Next
        'Export animation records
        Data &= Environment.NewLine
        Data &= "[Animation records]" & Environment.NewLine
        ' After trimming, the header row starts with #Record, so ImportActor skips it; data rows
        ' hold six columns in the order ImportActor splits them: record number, image, X speed, X
        ' direction, Y speed, Y direction.
        For Each Result In {"#Record", "Image", "X Speed", "X Direction", _
                "Y Speed", "Y Direction"}
            Data &= (Result & ":").PadLeft(15)
        Next
        Data &= Environment.NewLine
        For Each AnimationRecordItem In ActorAnimationRecords()
            Data &= CStr(Record).PadLeft(15)
            Data &= CStr(AnimationRecordItem.ImageRecord).PadLeft(15)
            Data &= CStr(AnimationRecordItem.XSpeed).PadLeft(15)
            ' Direction words are right, left, down, up or ?; ImportActor treats anything other
            ' than right as left and anything other than down as up.
            Data &= DirectionName(AnimationRecordItem.XDirection, True).PadRight(12). _
                PadLeft(15)
            Data &= CStr(AnimationRecordItem.YSpeed).PadLeft(15)
            Data &= DirectionName(AnimationRecordItem.YDirection).PadRight(12).PadLeft(15) & _
                Environment.NewLine
            Record += 1
        Next
        'Export animation record lists
        Data &= Environment.NewLine
        Data &= "[Animation record lists]" & Environment.NewLine
        For Each Result In {"#Action", "Record", "Count", "Loop"}
            Data &= (Result & ":").PadRight(15)
        Next
        Data &= Environment.NewLine
        ' Action and way indexes come from the header counts but index the parsed menu lists, so
        ' the two must agree.
        For OneAction = AnimationRecordLists.GetLowerBound(1) To _
                AnimationRecordLists.GetUpperBound(1)
            Data &= "#" & MenuItemName(MenuItems.Actions(OneAction)) & Environment.NewLine
            For OneWay = AnimationRecordLists.GetLowerBound(2) To _
                    AnimationRecordLists.GetUpperBound(2)
                ' Padding the newline to seven characters indents the following value row; the #
                ' label lines are dropped on import, leaving one row of three values per action
                ' and way pair, in action-major order.
                Data &= " #" & MenuItemName(MenuItems.Ways(OneWay)) & _
                    Environment.NewLine.PadRight(7)
                For AnimationRecordListItem = AnimationRecordLists.GetLowerBound(0) To _
                        AnimationRecordLists.GetUpperBound(0)
                    Data &= AnimationRecordLists(AnimationRecordListItem, OneAction, OneWay). _
                     ToString.PadLeft(15)
                Next
                Data &= Environment.NewLine
            Next
        Next
        ' The file name is the actor name with its stored prefix and suffix stripped.
        System.IO.File.WriteAllText(System.IO.Path.Combine(ExportPath, _
            MenuItemName(ActorName) & ".txt"), Data)
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
End Sub
''' <summary>
''' Decodes every image record's coded stream into 4-bit index bytes, draws them into a bitmap using
''' the cached palette and TransparentColor, and saves each as a BMP named after the actor plus the
''' image number. Returns the file names in record order for the [Images] section.
''' </summary>
Public Function ExportImages(ByVal ExportPath As String) As String()
    Dim ImageNames As New List(Of String)
    Try
        Dim HighIndex As Integer = Nothing
        Dim LowIndex As Integer = Nothing
        Dim DataArray As New List(Of Byte)
        Dim DataBytes As Integer = Nothing
        Dim DataOffset As Integer = Nothing
        Dim Image As Bitmap = Nothing
        Dim Offset As Integer = Nothing
        Dim Repeats As Integer = Nothing
        Dim ImageName As String = ActorName
        Dim Value As Integer = Nothing
        Dim X As Integer = Nothing
        Dim Y As Integer = Nothing
        ' A stored name such as -- Hero\Nxxxxx is cut from the first space to the first backslash,
        ' giving Hero, so files become Hero0.bmp, Hero1.bmp and so on.
        ImageName = ImageName.Substring(ImageName.IndexOf(" ")).Trim
        ImageName = ImageName.Substring(0, ImageName.IndexOf("\")).Trim
        For OneImage As Integer = 0 To ActorImageRecords.Count - 1
            DataArray.Clear()
            DataOffset = ActorImageRecords()(OneImage).DataOffset
            ' The first word at DataOffset is the length of the coded stream that follows,
            ' matching the prefix Compress writes.
            DataBytes = GetWord(DataOffset)
            Offset = DataOffset + 2
            Do While Offset < DataOffset + 2 + DataBytes
                Value = ActorData()(Offset)
                Offset += 1
                ' Codes 00-3F copy the next Value + 1 bytes literally, so 02 followed by three
                ' bytes copies those three.
                If Value >= 0 AndAlso _
                        Value <= &H3F Then
                    Repeats = Value
                    For Byte1 As Integer = Offset To Offset + Repeats
                        DataArray.Add(ActorData()(Byte1))
                        Offset += 1
                    Next
                ElseIf Value >= &H40 AndAlso _
                        Value <= &H7F Then
                    ' Codes 40-7F repeat the next byte Value - 40h + 1 times because the loop runs
                    ' from 0 to Repeats; 42 33 gives 33 33 33.
                    Repeats = Value - &H40
                    For Byte1 As Integer = Nothing To Repeats
                        DataArray.Add(ActorData()(Offset))
                    Next
                    Offset += 1
                ElseIf Value >= &H81 AndAlso _
                        Value <= &HBF Then
                    ' Codes 81-BF repeat the next four bytes Value - 80h + 1 times, so 81 and four
                    ' bytes yield those four bytes twice.
                    Repeats = Value - &H80
                    For Byte1 As Integer = 0 To Repeats
                        For Byte2 As Integer = Offset To Offset + 3
                            DataArray.Add(ActorData()(Byte2))
                        Next
                    Next
                    Offset += 4
                ElseIf Value >= &HC0 AndAlso _
                        Value <= &HFF Then
                    ' Codes C0-FF repeat the next byte in multiples of four: C0 gives 4 copies and
                    ' C1 gives 8.
                    Repeats = (Value - &HBF) * 4
                    For Byte1 As Integer = 1 To Repeats
                        DataArray.Add(ActorData()(Offset))
                    Next
                    Offset += 1
                Else
                    'The current index offset is not a valid index offset.
                    'This takes the next index offset in the list and moves on.
                End If
            Loop
            'Begin the bitmap creation process.
            With ActorImageRecords()(OneImage)
                ' Pixels are filled two per byte, high nibble on the left, BytesPerRow bytes per
                ' row, so the decoded bytes must cover Height * BytesPerRow.
                Image = New Bitmap(.Width, .Height)
                Offset = Nothing
                For Y = Nothing To .Height - 1
                    ' X advances by two because each byte supplies two adjacent pixels.
                    For X = Nothing To (.BytesPerRow * 2) - 1 Step 2
                        HighIndex = (DataArray(Offset) And &HF0) \ ColorDepth
                        LowIndex = DataArray(Offset) And &HF
                        ' Index 0 is drawn in the current TransparentColor rather than palette
                        ' entry 0; other indexes take ActorPalette's expanded colours.
                        Image.SetPixel(X, Y, If(HighIndex = 0, TransparentColor, _
                            ActorPalette()(HighIndex)))
                        'Set Pixel cannot write to a bitmap odd number of pixels
                        'in width when BytesPerRow only accounts for an even
                        'number. Only attempt to write the odd byte when the pixel
                        'is not the last in the bitmap.
                        If X + 1 < .Width Then
                            Image.SetPixel(X + 1, Y, If(LowIndex = 0, TransparentColor, _
                                ActorPalette()(LowIndex)))
                        End If
                        Offset += 1
                    Next
                Next
            End With
            ImageNames.Add(ImageName & OneImage.ToString & ".bmp")
            Image.Save(System.IO.Path.Combine(ExportPath, _
                ImageNames(ImageNames.Count - 1)), ImageFormat.Bmp)
            Image.Dispose()
        Next
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return ImageNames.ToArray
End Function
''' <summary>
''' Copies Count bytes from an absolute Offset in the loaded file. An empty result makes ToggleWord
''' and ToggleDWord fail, report through HandleError and return 0, so header reads beyond a short or
''' rejected file come back as 0.
''' </summary>
Public Function GetBytes(ByVal Offset As Integer, ByVal Count As Integer) As Byte()
    Dim Bytes(-1) As Byte
    Try
        If Offset + Count < ActorData.Count Then
            Array.Resize(Bytes, Count)
            Array.Copy(ActorData(), Offset, Bytes, 0, Count)
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Bytes
End Function
''' <summary>
''' Reads a four-byte little-endian integer at an absolute position; stored section offsets still
''' need GetOffset to become absolute.
''' </summary>
Public Function GetDWord(ByVal Position As Integer) As Integer
    Try
        Return ToggleDWord(GetBytes(Position, 4))
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' Converts a bitmap into the packed 4-bit index bytes that Compress then codes, scanning rows top
''' to bottom. Pixels equal to Transparent get index 0; every other pixel gets the palette entry
''' chosen by the per-channel search below.
''' </summary>
Public Function GetIndexes(ByVal ImageO As Bitmap, ByVal Palette() As Byte, _
    ByVal Transparent As Drawing.Color) As Byte()
    Dim Indexes As New List(Of Byte)
    Try
        Dim BestIndex As Integer = Nothing
        Dim Done As Boolean = Nothing
        Dim BytesPerRow As Integer = Nothing
        Dim Color As System.Drawing.Color = Nothing
        Dim Comparison() As Integer = {}
        Dim BestErrors() As Integer = {}
        Dim Value As Integer = Nothing
        Dim ColorIndex As Integer
        Dim X As Integer
        With ImageO
            ' Half the width rounded up, so a 5-pixel row packs into 3 bytes.
            BytesPerRow = If(.Width Mod 2 = Nothing, .Width \ 2, (.Width + 1) \ 2)
            'Rows
            For Y As Integer = Nothing To .Height - 1
                'Columns
                For X = Nothing To (BytesPerRow * 2) - 1
                    ' For odd widths the column loop reaches one past the last pixel and stops
                    ' here.
                    If X > .Width - 1 Then Exit For
                    Color = .GetPixel(X, Y)
                    ' Both branches of the inner If add 0, so a transparent pixel leaves its
                    ' nibble at 0, which is index 0.
                    If Color = Transparent Then
                        Value = Value Or If(X Mod 2 <> Nothing, _
                            TransparentIndex, Nothing)
                    Else
                        'The maximum error allowed
                        Comparison = New Integer() {Color.R \ ColorDepth, _
                            Color.G \ ColorDepth, Color.B \ ColorDepth}
                        ' Starting every channel error at 16, above any 4-bit difference, means
                        ' index 0 is always accepted first, its errors being the colour's own
                        ' 4-bit channels, that is its distance from black.
                        BestErrors = New Integer() {ColorDepth, ColorDepth, ColorDepth}
                        'Color Indexes 0 to 15
                        For ColorIndex = Nothing To ColorDepth - 1
                            'Allow for a perfect match on index 0
                            Done = True
                            If ColorIndex <> 0 Then Comparison = _
                                CompareColors(Color, ColorIndex, Palette)
                            For OneComparison As Integer = Comparison.GetLowerBound(0) To _
                                    Comparison.GetUpperBound(0)
                                ' A candidate replaces the current best only if none of its three
                                ' channel errors exceeds the best's, so it must be no worse on
                                ' every channel, and ties go to the higher index. For colour
                                ' nibbles 12, 6, 3, an entry with errors 0, 0, 1 beats index 0,
                                ' but one with 0, 0, 4 does not.
                                If Comparison(OneComparison) > _
                                        BestErrors(OneComparison) Then
                                    Done = False
                                    Exit For
                                End If
                            Next 'OneComparison
                            If Done Then
                                BestIndex = ColorIndex
                                BestErrors = Comparison
                            End If
                        Next 'ColorIndex
                        ' Even columns fill the high nibble and odd columns the low one. The byte
                        ' is emitted after each odd column and after a row's last column, so
                        ' indexes 3 then 10 give &H3A, and a row of odd width ends in a byte whose
                        ' low nibble is 0.
                        Value = Value Or If(X Mod 2 = Nothing, _
                            BestIndex * ColorDepth, BestIndex)
                    End If
                    If X Mod 2 <> Nothing OrElse X = .Width - 1 Then
                        Indexes.Add(Convert.ToByte(Value))
                        Value = Nothing
                    End If
                Next 'X
            Next 'Y
        End With
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Indexes.ToArray
End Function
''' <summary>
''' Returns 0 for an unknown Nibble value and, after a HandleError report, for a position outside
''' the file.
''' </summary>
Public Function GetNibble(ByVal Position As Integer, ByVal Nibble As NibblesE) As Integer
    Try
        Select Case Nibble
            Case NibblesE.HighNibble
                Return (ActorData()(Position) And &HF0) \ ColorDepth
            Case NibblesE.LowNibble
                Return (ActorData()(Position) And &HF)
        End Select
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' Adds BaseOffset to the relative offset stored at Position; a stored 52 becomes absolute 127.
''' </summary>
Public Function GetOffset(ByVal Position As LocationsE) As Integer
    Try
        Return LocationsE.BaseOffset + GetDWord(Position)
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' Reads a two-byte little-endian value, so the result ranges from 0 to 65535.
''' </summary>
Public Function GetWord(ByVal Position As Integer) As Integer
    Try
        Return ToggleWord(GetBytes(Position, 2))
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' Shows the full exception text; OK returns so the caller carries on with its fallback result,
''' while Cancel ends the whole application with End. On Error Resume Next keeps a failure of the
''' message box itself from raising again.
''' </summary>
Public Sub HandleError(ByVal ExceptionO As Exception)
    On Error Resume Next
    If MessageBox.Show(ExceptionO.ToString, My.Application.Info.Title, _
            MessageBoxButtons.OKCancel, MessageBoxIcon.Error) = _
            System.Windows.Forms.DialogResult.Cancel Then
        End
    End If
End Sub
''' <summary>
''' Parses a text file in ExportActor's layout and writes a new .act file beside it, returning its
''' path, or Nothing if a section is rejected or an exception is reported. Lines starting with # are
''' dropped, lines are trimmed, and tabs and runs of spaces collapse to single spaces. Sections may
''' come in any order, except that [Palette] must precede [Images], and [Transparent] must also
''' precede [Images] to take effect, because each image is converted as soon as it is read;
''' otherwise white is used.
''' </summary>
Public Function ImportActor(ByVal ImportPath As String) As String
    Try
        Dim ActionMenus As New List(Of String)
        Dim ActorName As String = Nothing
        Dim AnimationRecordLists As New List(Of Byte)
        Dim AnimationRecords As New List(Of Byte)
        Dim FileLines() As String = Nothing
        Dim ListPlaneLength As Integer = Nothing
        Dim ImageRecordsLength As Integer = Nothing
        Dim TransparentColor As Color = System.Drawing.Color.White
        Dim WayMenus As New List(Of String)
        Dim ActionMenuOffset As Integer = Nothing
        Dim WayMenuOffset As Integer = Nothing
        Dim ActorNameOffset As Integer = Nothing
        Dim NameBytes As New List(Of Byte)
        Dim Actions As New List(Of Byte)
        Dim Ways As New List(Of Byte)
        Dim AnimationCount1Offset As Integer = Nothing
        Dim AnimationCount2Offset As Integer = Nothing
        Dim AnimationRecordListOffset As Integer = Nothing
        Dim EndOfMenuOffset As Integer = Nothing
        Dim Images As New List(Of ImportedImageStr)
        Dim Offset As Integer = Nothing
        Dim ImportedPalette As New List(Of Byte)
        Dim NewActorData As New List(Of Byte)
        'Load the file lines.
        FileLines = System.IO.File.ReadAllLines(ImportPath)
        'Strip the file lines of extraneous data.
        FileLines = FileLines.Where(Function(Item) Not Item.Trim.StartsWith("#")).ToArray
        For OneLine As Integer = FileLines.GetLowerBound(0) To FileLines.GetUpperBound(0)
            FileLines(OneLine) = FileLines(OneLine).Trim
            FileLines(OneLine) = FileLines(OneLine).Replace(TAB, " ")
            While FileLines(OneLine).Contains("  ")
                FileLines(OneLine) = FileLines(OneLine).Replace("  ", " ")
            End While
        Next
        ' Section readers advance OneLine themselves and stop at a blank line or the end, so each
        ' section ends at its first blank line and the For loop resumes after it.
        For OneLine As Integer = FileLines.GetLowerBound(0) To FileLines.GetUpperBound(0)
            If Not FileLines(OneLine) = Nothing Then
                If FileLines(OneLine).ToLower = "[actions]" Then
                    Do
                        OneLine += 1
                        If OneLine > FileLines.GetUpperBound(0) OrElse _
                                FileLines(OneLine) = Nothing Then Exit Do
                        ' Builds --Name\N256 plus a two-digit index, so a third action Jump
                        ' becomes --Jump\N25602.
                        ActionMenus.Add(ActionWayPrefix & FileLines(OneLine) & _
                            ActionSuffix & ActionMenus.Count.ToString.PadLeft(2, "0"c))
                    Loop
                    Array.ForEach(Of String)(ActionMenus.ToArray, _
                        Sub(Item) Actions.AddRange(TextToBytes(Item & Delimiter)))
                ElseIf FileLines(OneLine).ToLower = "[animation record lists]" Then
                    Do
                        OneLine += 1
                        If OneLine > FileLines.GetUpperBound(0) OrElse _
                                FileLines(OneLine) = Nothing Then Exit Do
                        ' Each line holds decimal values, normally the record, count and loop
                        ' triple for one action and way pair; they are collected flat and split
                        ' into three planes when the file is laid out.
                        Array.ForEach(Of String)(FileLines(OneLine).Split(" "c), _
                            Sub(Item) AnimationRecordLists.Add(Convert.ToByte(Item)))
                    Loop
                ElseIf FileLines(OneLine).ToLower = "[animation records]" Then
                    Dim LineItems() As String = {}
                    Dim XDirection As Byte
                    Dim XSpeed As Byte
                    Dim YDirection As Byte
                    Dim YSpeed As Byte
                    Do
                        OneLine += 1
                        If OneLine > FileLines.GetUpperBound(0) OrElse _
                                FileLines(OneLine) = Nothing Then Exit Do
                        LineItems = FileLines(OneLine).Split(" "c)
                        ' The record number in column 0 is not used, because records are stored in
                        ' file order.
                        XDirection = If(LineItems(3).ToUpper = "RIGHT", _
                            DownRight, UpLeft)
                        ' A left speed is stored as 256 minus the speed, so 3 becomes 253, which
                        ' UnsignByte turns back into 3.
                        XSpeed = Convert.ToByte(SignByte(Convert.ToInt32(LineItems(2)), XDirection = UpLeft))
                        YDirection = If(LineItems(5).ToUpper = "DOWN", _
                            DownRight, UpLeft)
                        YSpeed = Convert.ToByte(SignByte(Convert.ToInt32(LineItems(4)), YDirection = UpLeft))
                        AnimationRecords.AddRange(New Byte() _
                            {YSpeed, YDirection, Convert.ToByte(LineItems(1)), Nothing, XSpeed, _
                            XDirection})
                    Loop
                ElseIf FileLines(OneLine).ToLower = "[images]" Then
                    Dim Bitmap As Bitmap = Nothing
                    Dim Image As New ImportedImageStr
                    If ImportedPalette.Count = 0 Then
                        MessageBox.Show("The palette must precede the image list.", _
                            My.Application.Info.Title, MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
                        Return Nothing
                    End If
                    'Convert the image to byte data with compression.
                    Do
                        OneLine += 1
                        If OneLine > FileLines.GetUpperBound(0) OrElse _
                                FileLines(OneLine) = Nothing Then Exit Do
                        ' Image paths are resolved against the folder of the text file.
                        Bitmap = New Bitmap(System.IO.Path.Combine(System.IO.Path. _
                            GetDirectoryName(ImportPath), FileLines(OneLine)))
                        Image.Data = New List(Of Byte)
                        Image.Data.AddRange(Compress(GetIndexes(Bitmap, _
                            ImportedPalette.ToArray, TransparentColor)))
                        Image.Height = Bitmap.Height
                        Image.Width = Bitmap.Width
                        Image.BytesPerRow = If(Image.Width Mod 2 = Nothing, _
                            Image.Width \ 2, (Image.Width + 1) \ 2)
                        Bitmap.Dispose()
                        Images.Add(Image)
                    Loop
                ElseIf FileLines(OneLine).ToLower = "[name]" Then
                    ' [Name] and [Transparent] read only the single line that follows.
                    OneLine += 1
                    ActorName = FileLines(OneLine)
                    ' Stored as -- Name\Nxxxxx with a zero delimiter, while the output .act file
                    ' is named after the raw name.
                    NameBytes = TextToBytes(NamePrefix & ActorName & NameSuffix & _
                        Delimiter)
                ElseIf FileLines(OneLine).ToLower = "[palette]" Then
                    Dim LineItems() As String = {}
                    Dim ColorIndex As Integer = Nothing
                    Do
                        OneLine += 1
                        If OneLine > FileLines.GetUpperBound(0) OrElse _
                                FileLines(OneLine) = Nothing Then
                            ' Exactly 16 lines are read; a blank line or the end of the file
                            ' before the sixteenth aborts the import.
                            MessageBox.Show(ColorDepth.ToString & _
                            " colors expected in the palette.", My.Application.Info.Title, _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return Nothing
                        End If
                        LineItems = FileLines(OneLine).Split(" "c)
                        ' Each line holds red, green and blue as hex digits, packed as green * 16
                        ' Or blue and then red, the layout ActorPalette decodes; C 5 A becomes
                        ' bytes 5A 0C.
                        ImportedPalette.AddRange(New Byte() _
                            {Convert.ToByte(Convert.ToInt32(LineItems(1), ColorDepth) * _
                            ColorDepth Or Convert.ToInt32(LineItems(2), ColorDepth)), _
                            Convert.ToByte(LineItems(0), ColorDepth)})
                        ColorIndex += 1
                    Loop While ColorIndex <= ColorDepth - 1
                ElseIf FileLines(OneLine).ToLower = "[transparent]" Then
                    OneLine += 1
                    ' Or-ing in FF000000 forces a fully opaque alpha whatever the text gives, so
                    ' FFFFFF and FFFFFFFF both give opaque white.
                    TransparentColor = System.Drawing.Color.FromArgb( _
                        Convert.ToInt32(FileLines(OneLine), ColorDepth) Or &HFF000000)
                ElseIf FileLines(OneLine).ToLower = "[ways]" Then
                    Do
                        OneLine += 1
                        If OneLine > FileLines.GetUpperBound(0) OrElse _
                                FileLines(OneLine) = Nothing Then Exit Do
                        ' Ways get an unpadded index, so the eleventh way ends in \N281610.
                        WayMenus.Add(ActionWayPrefix & FileLines(OneLine) & _
                            WaySuffix & WayMenus.Count.ToString)
                    Loop
                    Array.ForEach(Of String)(WayMenus.ToArray, _
                        Sub(Item) Ways.AddRange(TextToBytes(Item & Delimiter)))
                End If
            End If
        Next
        ' Every offset computed below is relative to BaseOffset and follows the order in which the
        ' sections are appended.
        ImageRecordsLength = (Images.Count * ImageRecordLength)
        ' One two-byte item per action and way pair; 4 actions and 2 ways give 16 bytes per plane,
        ' and the three plane offsets follow each other by that much.
        ListPlaneLength = (ActionMenus.Count * WayMenus.Count * AnimationRecordListItemLength)
        ' The 6 covers the five bytes from BaseOffset to the image records at 80 plus the zero
        ' byte appended after the animation records. With 2 images (28 bytes) and 3 records (18
        ' bytes) the value is 52, absolute 127, which is 80 + 28 + 18 + 1.
        AnimationRecordListOffset = ImageRecordsLength + AnimationRecords.Count + 6
        AnimationCount1Offset = AnimationRecordListOffset + ListPlaneLength
        AnimationCount2Offset = AnimationCount1Offset + ListPlaneLength
        ' The name offset lands on the zero byte appended before the name, and each later menu
        ' offset lands on the last byte of the section before it, its zero delimiter; the readers
        ' scan inclusively and skip control characters, so these bytes add nothing.
        ActorNameOffset = AnimationCount2Offset + ListPlaneLength
        ActionMenuOffset = ActorNameOffset + NameBytes.Count
        WayMenuOffset = ActionMenuOffset + Actions.Count
        EndOfMenuOffset = WayMenuOffset + Ways.Count
        With NewActorData
            ' A leading zero places the signature at byte 1.
            .Add(Nothing)
            .AddRange(Signature)
            .AddRange(ImportedPalette)
            ' Header fields follow at the positions in LocationsE: image count at 36, two zero
            ' bytes, then the records size and the offsets from 42.
            .AddRange(ToLittleEndian(Images.Count, 4))
            .AddRange(New Byte() {Nothing, Nothing})
            .AddRange(ToLittleEndian(ImageRecordsLength, 4))
            .AddRange(ToLittleEndian(AnimationRecordListOffset, 4))
            .AddRange(ToLittleEndian(AnimationCount1Offset, 4))
            .AddRange(ToLittleEndian(AnimationCount2Offset, 4))
            .AddRange(ToLittleEndian(ActorNameOffset, 4))
            .AddRange(ToLittleEndian(ActionMenus.Count, 2))
            .AddRange(ToLittleEndian(ActionMenuOffset, 4))
            .AddRange(ToLittleEndian(WayMenus.Count, 2))
            .AddRange(ToLittleEndian(WayMenuOffset, 4))
            .AddRange(ToLittleEndian(EndOfMenuOffset, 4))
            .AddRange(New Byte() {Nothing, Nothing})
            ' Image data offsets are absolute and start right after the last way byte; each
            ' further image starts where the previous coded data ends.
            Offset = LocationsE.BaseOffset + EndOfMenuOffset + 1
            For Each Image As ImportedImageStr In Images
                .AddRange(ToLittleEndian(Offset, 4))
                .AddRange(ToLittleEndian(Image.BytesPerRow, 2))
                .AddRange(ToLittleEndian(Image.Height, 2))
                .AddRange(ToLittleEndian(Image.Width, 2))
                .AddRange(New Byte() {Nothing, Nothing, Nothing, Nothing})
                Offset += Image.Data.Count
            Next
            .AddRange(AnimationRecords.ToArray)
            .Add(Nothing)
            For Z As Integer = 0 To 2
                ' For each plane Z, every third value starting at Z is written as a zero byte plus
                ' the value, so triples 1 2 0 and 3 1 1 give plane 0 as 1, 3, plane 1 as 2, 1 and
                ' plane 2 as 0, 1; values beyond the last full triple are not written.
                For Y As Integer = Nothing To AnimationRecordLists.Count - 3 Step 3
                    .AddRange(New Byte() {Nothing, AnimationRecordLists(Y + Z)})
                Next
            Next
            .Add(Nothing)
            .AddRange(NameBytes)
            .AddRange(Actions.ToArray)
            .AddRange(Ways.ToArray)
            Array.ForEach(Of ImportedImageStr)(Images.ToArray, _
                Sub(Item) .AddRange(Item.Data))
        End With
        ' The .act file goes beside the text file and replaces any file of the same name.
        System.IO.File.WriteAllBytes(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ImportPath), _
            ActorName & ".act"), NewActorData.ToArray)
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ImportPath), _
            ActorName & ".act")
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' Cuts a stored string at its first backslash and drops the first two characters, so --Walk\N25600
''' gives Walk and -- Hero\Nxxxxx gives Hero after trimming. A string without a backslash fails into
''' HandleError and returns Nothing.
''' </summary>
Public Function MenuItemName(ByVal MenuItem As String) As String
    Try
        Return MenuItem.Substring(0, MenuItem.IndexOf("\")).Substring(2).Trim
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' Builds the title, version and company line from the assembly information.
''' </summary>
Public Function ProgramInformation() As String
    Try
        Dim Info As AssemblyInfo = My.Application.Info
        Return Info.Title & " v" & Info.Version.ToString & " - by: " & _
            Info.CompanyName
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' Encodes a magnitude as the byte stored for a left or up direction, 256 - Value, so 3 becomes
''' 253; otherwise the value passes through.
''' </summary>
Public Function SignByte(ByVal Value As Integer, ByVal IsNegative As Boolean) As Integer
    Try
        Return If(IsNegative, 256 - Value, Value)
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' One byte per character; a character above 255 makes Convert.ToByte throw, which reaches
''' ImportActor's handler.
''' </summary>
Private Function TextToBytes(ByVal Text As String) As List(Of Byte)
    Dim ByteList As New List(Of Byte)
    Array.ForEach(Of Char)(Text.ToCharArray, _
        Sub(Character) ByteList.Add(Convert.ToByte(Character)))
    Return ByteList
End Function
''' <summary>
''' The output is least significant byte first, the same order ToggleWord and ToggleDWord read.
''' For example, (&amp;H1234, 2) gives {&amp;H34, &amp;H12}. Number must fit in Length bytes.
''' </summary>
Private Function ToLittleEndian(ByVal Number As Integer, ByVal Length As Integer) As Byte()
    Dim Values As New List(Of Byte)
    Try
        ' Formats as hex, pads to two digits per byte, and takes digit pairs from the right so the
        ' lowest byte comes first.
        Dim HexNumber As String = Number.ToString("X").PadLeft(Length * 2, "0"c)
        For OneInteger As Integer = HexNumber.Length - 2 To Nothing Step -2
            Values.Add(Convert.ToByte(HexNumber.Substring(OneInteger, 2), ColorDepth))
        Next
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Values.ToArray
End Function
''' <summary>
''' Reassembles four little-endian bytes by writing them as hex, highest first, and parsing base 16:
''' 34, 12, 00, 00 gives 1234h, which is 4660. Values with the top bit set come back negative, and
''' fewer than four bytes fail into HandleError and give 0.
''' </summary>
Public Function ToggleDWord(ByVal Bytes() As Byte) As Integer
    Try
        Return Convert.ToInt32(Bytes(3).ToString("X").PadLeft(2, "0"c) & _
            Bytes(2).ToString("X").PadLeft(2, "0"c) & Bytes(1).ToString("X").PadLeft(2, "0"c) & _
            Bytes(0).ToString("X").PadLeft(2, "0"c), ColorDepth)
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' Same as ToggleDWord for two bytes: 34, 12 gives 4660.
''' </summary>
Public Function ToggleWord(ByVal Bytes() As Byte) As Integer
    Try
        Return Convert.ToInt32(Bytes(1).ToString("X").PadLeft(2, "0"c) & _
            Bytes(0).ToString("X").PadLeft(2, "0"c), ColorDepth)
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function
''' <summary>
''' Keeps the colour drawn for index 0 in a Static that starts as white. Refresh loads it from the
''' first line of an .ini named after the application title in the current directory, read as hex
''' ARGB; Replace lets the user pick a colour and saves it there. Refresh wins when both are set,
''' and with neither the cached colour is returned unchanged.
''' </summary>
Public Function TransparentColor(Optional ByVal Refresh As Boolean = Nothing, _
    Optional ByVal Replace As Boolean = Nothing) As System.Drawing.Color
    Static Color As System.Drawing.Color = System.Drawing.Color.White
    Try
        Dim ColorDialog As New System.Windows.Forms.ColorDialog
        Static FileName As String = My.Application.Info.Title & ".ini"
        If Refresh Then
            If System.IO.File.Exists(FileName) Then
                Color = System.Drawing.Color.FromArgb(Convert.ToInt32( _
                    System.IO.File.ReadAllLines(FileName)(0).Trim, ColorDepth))
            End If
        ElseIf Replace Then
            ColorDialog.Color = Color
            If Not ColorDialog.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
                Color = ColorDialog.Color
                IO.File.WriteAllText(FileName, Color.ToArgb.ToString("X"))
            End If
        End If
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Color
End Function
''' <summary>
''' Turns a stored speed byte back into a magnitude: values from 128 up are read as negative and
''' made positive, so 253 gives 3 and 5 stays 5.
''' </summary>
Public Function UnsignByte(ByVal Value As Integer) As Integer
    Try
        Return Math.Abs(If(Value >= 128, Value - 256, Value))
    Catch ExceptionO As Exception
        HandleError(ExceptionO)
    End Try
    Return Nothing
End Function

#End Region

End Module
