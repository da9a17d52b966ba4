''' <summary>
''' Main window. Every view reads the loaded actor and replaces DataBox's text, and each handler
''' passes its own errors to HandleError.
''' </summary>
Public Class InterfaceWindow

	Public Sub New()
		Try
			'Initialize the program's interface.
			InitializeComponent() 'This call is required by the designer.

			'Size the window relative to the screen.
			Me.Width = My.Computer.Screen.WorkingArea.Width / 1.1
			' Dividing by 1.1 sizes the window to about 91% of the working area. The Double result
			' is rounded into the Integer property, so a width of 1920 gives 1745.
			Me.Height = My.Computer.Screen.WorkingArea.Height / 1.1

			'Set the form's title.
			Text = My.Application.Info.Title

			'Automatically set the transparent color.
			TransparentColor(True)
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Displays the program's information in a message box.
	Private Sub InformationMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InformationMenu.Click
		Try
			MessageBox.Show(My.Application.Info.Description, ProgramInformation, MessageBoxButtons.OK, MessageBoxIcon.Information)
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Ends the application.
	Private Sub InterfaceWindow_FormClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosed
		' End stops the whole process at once, so no code placed after the form closes will run.
		Try
			End
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Asks the user to close the application.
	Private Sub CloseMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseMenu.Click
		Try
			Close()
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Asks the user to select the actor to load.
	Private Sub LoadActorMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadActorMenu.Click
		Try
			Dim Search As OpenFileDialog

			'Create a new open file dialog.
			Search = New OpenFileDialog

			With Search
				'Only show actor files.
				.CheckFileExists = True
				' Clearing the name keeps the dialog from offering an earlier file name.
				.FileName = Nothing
				.Filter = "Actor files (*.act)|*.act"
				.FilterIndex = 1
			End With

			'Look for the actor to load.
			If Search.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
				'Load the given actor.
				ActorData(Search.FileName)

				'Show the actor's full path in the title.
				Text = My.Application.Info.Title & " - " & Search.FileName

				'Display its general information in the data box.
				DisplayGeneralInformationMenu.PerformClick()
			End If
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Displays the actor's general information in the data box.
	Private Sub DisplayGeneralInformationMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayGeneralInformationMenu.Click
		Try
			Dim Path As String = Nothing

			'Verify that an actor has been loaded.
			If ActorLoaded() = False Then
				' ActorLoaded has already told the user, so leaving quietly here is enough.
				Exit Sub
			End If

			'Get the actor's full path.
			ActorData(Path)

			With DataBox
				'Tell the user what type of information is being displayed.
				.Text = "General information:" & Environment.NewLine

				'Display the actor's path, name, number of actions, number of images and number of ways.
				.Text &= "-Path: " & Path & Environment.NewLine
				.Text &= "-Name: " & ActorName(False) & Environment.NewLine
				' These are header fields read straight from the loaded bytes: words at 62 and 68
				' and a double word at 36.
				.Text &= "-Actions: " & GetWord(LocationsE.ActionCount) & Environment.NewLine
				.Text &= "-Images: " & GetDWord(LocationsE.ImageCount) & Environment.NewLine
				.Text &= "-Ways: " & GetWord(LocationsE.WayCount)
			End With
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Displays the actor's image data stream in the data box.
	Private Sub DisplayImageDataMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayImageDataMenu.Click
		Try
			Dim Offset As Integer = Nothing
			Dim Data As String = Nothing
			Dim Size As Integer = Nothing

			'Verify that an actor has been loaded.
			If ActorLoaded() = False Then
				Exit Sub
			End If

			'Tell the user what kind of information it is being displayed.
			Data = "Image data:" & Environment.NewLine

			'Loop through each image.
			For I As Integer = 0 To ActorImageRecords(False).Count - 1
				'Get its offset.
				Offset = ActorImageRecords(False)(I).DataOffset
				'Get its size.
				Size = GetWord(Offset)

				'Display its image number and size.
				Data &= Environment.NewLine & "Image #" & I & " - Size: " & Size & Environment.NewLine

				'Display each octet until the image is done being shown.
				For J As Integer = (Offset + 2) To (Offset + 2 + (Size - 1))
					' Each image's data starts with a word holding its byte count, so the dump
					' skips those two bytes and shows Size bytes after them. With Offset 100 and
					' Size 3 it shows bytes 102, 103 and 104; a byte of 10 prints as "0A".
					Data &= ActorData()(J).ToString("X").PadLeft(2, "0"c) & " "
				Next J

				'Add an extra line afterwards.
				Data &= Environment.NewLine
			Next I

			'Display the data.
			DataBox.Text = Data
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Displays the actor's image list.
	Private Sub DisplayImageListMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayImageListMenu.Click
		Try
			Dim Record As Integer = Nothing

			'Verify that an actor has been loaded.
			If ActorLoaded() = False Then
				Exit Sub
			End If

			With DataBox
				'Tell the user what kind of information is being displayed.
				.Text = "Image records:" & Environment.NewLine

				'Add headers.
				For Each Item As String In {"Image", "Offset", "Size", "Bytes Per Row", "Width", "Height"}
					' Each heading is right-aligned in a 16-wide column, matching the data cells
					' below. Changing one width without the others breaks the alignment.
					.Text &= (Item & ":").PadLeft(16)
				Next Item

				'Display the actor's image list.
				.Text &= Environment.NewLine

				'Parse each image record.
				For Each ARecord As ImageRecordStr In ActorImageRecords(False)
					' Record starts at 0, so the numbering matches the index used when images are
					' looked up by number.
					.Text &= CStr(Record).PadLeft(16)
					.Text &= CStr(ARecord.DataOffset).PadLeft(16)
					' The size shown is the same leading word that the image data view reads
					' before its bytes.
					.Text &= CStr(GetWord(ARecord.DataOffset)).PadLeft(16)
					.Text &= CStr(ARecord.BytesPerRow).PadLeft(16)
					.Text &= CStr(ARecord.Width).PadLeft(16)
					.Text &= CStr(ARecord.Height).PadLeft(16) & Environment.NewLine

					'Get the next record.
					Record += 1
				Next ARecord
			End With
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Asks the user to display the actor's menu items.
	Private Sub DisplayMenuItemsMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayMenuItemsMenu.Click
		Try
			Dim MenuItemArray As MenuItemsStr

			'Verify that an actor has been loaded.
			If ActorLoaded() = False Then
				Exit Sub
			End If

			'Get the actor's menu items.
			MenuItemArray = ActorMenuItems(False)

			'Display all of the menu items in the data box.
			DataBox.Text = "Actions:"
			' Each item is appended to DataBox.Text in turn, so the whole text is rebuilt once per
			' item.
			Array.ForEach(MenuItemArray.Actions.ToArray, Sub(Item As String) DataBox.Text &= Environment.NewLine & Item)
			DataBox.Text &= Environment.NewLine & Environment.NewLine & "Ways:"
			Array.ForEach(MenuItemArray.Ways.ToArray, Sub(Item As String) DataBox.Text &= Environment.NewLine & Item)
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Displays the actor's palette.
	Private Sub DisplayPaletteMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayPaletteMenu.Click
		Try
			'Verify that an actor has been loaded.
			If ActorLoaded() = False Then
				Exit Sub
			End If

			'Clear whatever is in the data box.
			DataBox.Clear()

			'Tell the user what type of information is being displayed.
			DataBox.Text = "The actor's palette:" & Environment.NewLine & Environment.NewLine

			'Display the header.
			DataBox.Text &= "I: R: G: B:" & Environment.NewLine
			
			'Loop for each entry in the palette.
			For I As Integer = 0 To ActorPalette(False).Count - 1
				'Get its RGB values.
				With ActorPalette(False)(I)
					'Display the entry number and its color.
					DataBox.Text &= CStr(I).PadLeft(2)
					' ToString("X") drops the leading zero, so the padding keeps every channel two
					' digits wide, as in 5 -> "05".
					DataBox.Text &= " " & .R.ToString("X").PadLeft(2, "0"c)
					DataBox.Text &= " " & .G.ToString("X").PadLeft(2, "0"c)
					DataBox.Text &= " " & .B.ToString("X").PadLeft(2, "0"c) & Environment.NewLine
				End With
			Next I
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Displays the actor's animation record.
	Private Sub DisplayAnimationRecordsMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayAnimationRecordsMenu.Click
		Try
			Dim Record As Integer = Nothing

			'Verify that an actor has been loaded.
			If ActorLoaded() = False Then
				Exit Sub
			End If

			With DataBox
				'Tell the user what kind of information is being displayed.
				.Text = "Animation records:" & Environment.NewLine

				'Tell the user what kind of information is being displayed.
				For Each Item As String In {"Record", "Image", "X Speed", "X Direction", "Y Speed", "Y Direction"}
					.Text &= (Item & ":").PadLeft(15)
				Next Item

				'Add a nice separator between the headings and the actual data.
				.Text &= Environment.NewLine

				'Parse each animation record.
				For Each ARecord As AnimationRecordStr In ActorAnimationRecords(False)
					.Text &= CStr(Record).PadLeft(15)
					.Text &= CStr(ARecord.ImageRecord).PadLeft(15)
					.Text &= CStr(ARecord.XSpeed).PadLeft(15)
					' PadRight(12) left-aligns the direction name, then PadLeft(15) indents it by
					' three more spaces. Names of 12 characters or fewer therefore fill the same
					' 15-wide column as the numbers.
					.Text &= DirectionName(ARecord.XDirection, True).PadRight(12).PadLeft(15)
					.Text &= CStr(ARecord.YSpeed).PadLeft(15)
					.Text &= DirectionName(ARecord.YDirection, False).PadRight(12).PadLeft(15) & Environment.NewLine

					'Get the next record.
					Record += 1
				Next ARecord
			End With
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Parses the actor's animation record lists.
	Private Sub DisplayAnimationRecordListsMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayAnimationRecordListsMenu.Click
		Try
			'The actor's animation lists, indexed as Image*Action*Way.
			Dim AnimationLists(,,) As Integer = {}

			'The actor's menu items.
			Dim MenuItemArray As New MenuItemsStr

			'Verify that an actor has been loaded.
			If ActorLoaded() = False Then
				Exit Sub
			End If

			'Get the actor's menu items.
			MenuItemArray = ActorMenuItems(False)

			'Get the animation record lists.
			AnimationLists = ActorAnimationRecordLists(False)

			'Display the animation information to the user.
			With DataBox
				'Show their count and loop information.
				.Text = "Animation record lists:" & Environment.NewLine & Environment.NewLine & "Action:".PadRight(20)

				For Each Item As String In {"Record", "Count", "Loop"}
					.Text &= (Item & ":").PadLeft(10)
				Next Item

				.Text &= Environment.NewLine

				'Go through each action.
				For I As Integer = AnimationLists.GetLowerBound(1) To AnimationLists.GetUpperBound(1)
					'Show it.
					.Text &= MenuItemName(MenuItemArray.Actions(I)) & Environment.NewLine

					'Go through each way.
					For J As Integer = AnimationLists.GetLowerBound(2) To AnimationLists.GetUpperBound(2)
						'Show the way and prepare for it to display the image records.
						.Text &= Space(3) & MenuItemName(MenuItemArray.Ways(J)).PadRight(15)

						'Go through each image.
						For K As Integer = AnimationLists.GetLowerBound(0) To AnimationLists.GetUpperBound(0)
							' The array is indexed (K, I, J), so the inner loop runs along the
							' first dimension and prints one 10-wide column per index. This lines
							' up with the headings written above.
							.Text &= AnimationLists(K, I, J).ToString.PadLeft(10)
						Next K

						'Go on the next line.
						.Text &= Environment.NewLine
					Next J
				Next I
			End With
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Exports the actor.
	Private Sub ExportActor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportActorMenu.Click
		Try
			' AndAlso short-circuits, so the folder dialog opens only after ActorLoaded succeeds.
			' When no actor is loaded, the user only sees the notice and nothing is exported.
			Dim Search As FolderBrowserDialog

			'Create the folder browser dialog.
			Search = New FolderBrowserDialog

			'Show it to the user when an actor is loaded.
			If ActorLoaded() = True AndAlso Search.ShowDialog = Windows.Forms.DialogResult.OK Then
				'Process the actor.
				ExportActor(Search.SelectedPath)
			End If
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Imports the actor.
	Private Sub ImportActor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportActorMenu.Click
		Try
			' A result of Nothing or "" from ImportActor skips the reload and title change,
			' because VB compares a Nothing string as equal to an empty one.
			Dim FullPath As String = Nothing
			Dim Search As OpenFileDialog

			'Create a new open file dialog.
			Search = New OpenFileDialog

			With Search
				'Only show actor template files.
				.CheckFileExists = True
				.FileName = Nothing
				.Filter = "Actor template files (*.txt)|*.txt"
				.FilterIndex = 1
			End With

			'Look for the actor to import.
			If Search.ShowDialog = Windows.Forms.DialogResult.OK Then
				'Import the actor.
				FullPath = ImportActor(Search.FileName)

				'Verify that the actor has been imported.
				If FullPath <> Nothing Then
					'Update the actor's data.
					ActorData(FullPath)

					'Update the program's title.
					Text = My.Application.Info.Title & " - " & FullPath

					'Display its general information.
					DisplayGeneralInformationMenu.PerformClick()
				End If
			End If
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Toggles the actor's transparent color.
	Private Sub TransparencyMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TransparencyMenu.Click
		Try
			TransparentColor(Nothing, True)
		Catch ex As Exception
			HandleError(ex)
		End Try
	End Sub

	'Description: Verifies that an actor has been loaded.
	'Returns: True if it has, false if it hasn't and the user needs to be notified.
	Private Function ActorLoaded() As Boolean
		Try
			'Verify that an actor has been loaded.
			If ActorData.Length > 0 Then
				Return True
			Else
				'Tell the user no actor has been loaded.
				MessageBox.Show("No actor has been loaded.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End If
		Catch ex As Exception
			' An error while checking also falls through to False, so every display handler exits
			' without writing to DataBox.
			HandleError(ex)
		End Try

		'Return that there is no actor loaded.
		Return False
	End Function
End Class
