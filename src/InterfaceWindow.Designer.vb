<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InterfaceWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.MenuBar = New System.Windows.Forms.MenuStrip()
		Me.ProgramMenuMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.InformationMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.ProgramMenuSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.TransparencyMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.ProgramMenuSeparator2 = New System.Windows.Forms.ToolStripSeparator()
		Me.CloseMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.ActorMainMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.LoadActorMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.ActorMenuSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.DisplayAnimationRecordListsMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.DisplayAnimationRecordsMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.DisplayGeneralInformationMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.DisplayImageDataMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.DisplayImageListMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.DisplayMenuItemsMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.DisplayPaletteMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.ActorMenuSeparator2 = New System.Windows.Forms.ToolStripSeparator()
		Me.ExportActorMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.ImportActorMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.DataBox = New System.Windows.Forms.TextBox()
		Me.MenuBar.SuspendLayout()
		Me.SuspendLayout()
		'
		'MenuBar
		'
		Me.MenuBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProgramMenuMenu, Me.ActorMainMenu})
		Me.MenuBar.Location = New System.Drawing.Point(0, 0)
		Me.MenuBar.Name = "MenuBar"
		Me.MenuBar.Size = New System.Drawing.Size(423, 24)
		Me.MenuBar.TabIndex = 0
		Me.MenuBar.Text = "MenuStrip1"
		'
		'ProgramMenuMenu
		'
		Me.ProgramMenuMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InformationMenu, Me.ProgramMenuSeparator1, Me.TransparencyMenu, Me.ProgramMenuSeparator2, Me.CloseMenu})
		Me.ProgramMenuMenu.Name = "ProgramMenuMenu"
		Me.ProgramMenuMenu.Size = New System.Drawing.Size(65, 20)
		Me.ProgramMenuMenu.Text = "&Program"
		'
		'InformationMenu
		'
		Me.InformationMenu.Name = "InformationMenu"
		Me.InformationMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.J), System.Windows.Forms.Keys)
		Me.InformationMenu.Size = New System.Drawing.Size(186, 22)
		Me.InformationMenu.Text = "&Information"
		'
		'ProgramMenuSeparator1
		'
		Me.ProgramMenuSeparator1.Name = "ProgramMenuSeparator1"
		Me.ProgramMenuSeparator1.Size = New System.Drawing.Size(183, 6)
		'
		'TransparencyMenu
		'
		Me.TransparencyMenu.Name = "TransparencyMenu"
		Me.TransparencyMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
		Me.TransparencyMenu.Size = New System.Drawing.Size(186, 22)
		Me.TransparencyMenu.Text = "&Transparency"
		'
		'ProgramMenuSeparator2
		'
		Me.ProgramMenuSeparator2.Name = "ProgramMenuSeparator2"
		Me.ProgramMenuSeparator2.Size = New System.Drawing.Size(183, 6)
		'
		'CloseMenu
		'
		Me.CloseMenu.Name = "CloseMenu"
		Me.CloseMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
		Me.CloseMenu.Size = New System.Drawing.Size(186, 22)
		Me.CloseMenu.Text = "&Close"
		'
		'ActorMainMenu
		'
		Me.ActorMainMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadActorMenu, Me.ActorMenuSeparator1, Me.DisplayAnimationRecordListsMenu, Me.DisplayAnimationRecordsMenu, Me.DisplayGeneralInformationMenu, Me.DisplayImageDataMenu, Me.DisplayImageListMenu, Me.DisplayMenuItemsMenu, Me.DisplayPaletteMenu, Me.ActorMenuSeparator2, Me.ExportActorMenu, Me.ImportActorMenu})
		Me.ActorMainMenu.Name = "ActorMainMenu"
		Me.ActorMainMenu.Size = New System.Drawing.Size(48, 20)
		Me.ActorMainMenu.Text = "&Actor"
		'
		'LoadActorMenu
		'
		Me.LoadActorMenu.Name = "LoadActorMenu"
		Me.LoadActorMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
		Me.LoadActorMenu.Size = New System.Drawing.Size(261, 22)
		Me.LoadActorMenu.Text = "&Load Actor"
		'
		'ActorMenuSeparator1
		'
		Me.ActorMenuSeparator1.Name = "ActorMenuSeparator1"
		Me.ActorMenuSeparator1.Size = New System.Drawing.Size(258, 6)
		'
		'DisplayAnimationRecordListsMenu
		'
		Me.DisplayAnimationRecordListsMenu.Name = "DisplayAnimationRecordListsMenu"
		Me.DisplayAnimationRecordListsMenu.ShortcutKeyDisplayString = ""
		Me.DisplayAnimationRecordListsMenu.ShortcutKeys = System.Windows.Forms.Keys.F1
		Me.DisplayAnimationRecordListsMenu.Size = New System.Drawing.Size(261, 22)
		Me.DisplayAnimationRecordListsMenu.Text = "Display Animation Records &Lists"
		'
		'DisplayAnimationRecordsMenu
		'
		Me.DisplayAnimationRecordsMenu.Name = "DisplayAnimationRecordsMenu"
		Me.DisplayAnimationRecordsMenu.ShortcutKeys = System.Windows.Forms.Keys.F2
		Me.DisplayAnimationRecordsMenu.Size = New System.Drawing.Size(261, 22)
		Me.DisplayAnimationRecordsMenu.Text = "Display &Animation Records"
		'
		'DisplayGeneralInformationMenu
		'
		Me.DisplayGeneralInformationMenu.Name = "DisplayGeneralInformationMenu"
		Me.DisplayGeneralInformationMenu.ShortcutKeys = System.Windows.Forms.Keys.F3
		Me.DisplayGeneralInformationMenu.Size = New System.Drawing.Size(261, 22)
		Me.DisplayGeneralInformationMenu.Text = "Display &General Information"
		'
		'DisplayImageDataMenu
		'
		Me.DisplayImageDataMenu.Name = "DisplayImageDataMenu"
		Me.DisplayImageDataMenu.ShortcutKeys = System.Windows.Forms.Keys.F4
		Me.DisplayImageDataMenu.Size = New System.Drawing.Size(261, 22)
		Me.DisplayImageDataMenu.Text = "Display Image &Data"
		'
		'DisplayImageListMenu
		'
		Me.DisplayImageListMenu.Name = "DisplayImageListMenu"
		Me.DisplayImageListMenu.ShortcutKeys = System.Windows.Forms.Keys.F5
		Me.DisplayImageListMenu.Size = New System.Drawing.Size(261, 22)
		Me.DisplayImageListMenu.Text = "Display Image &List"
		'
		'DisplayMenuItemsMenu
		'
		Me.DisplayMenuItemsMenu.Name = "DisplayMenuItemsMenu"
		Me.DisplayMenuItemsMenu.ShortcutKeys = System.Windows.Forms.Keys.F6
		Me.DisplayMenuItemsMenu.Size = New System.Drawing.Size(261, 22)
		Me.DisplayMenuItemsMenu.Text = "Display &Menu Items"
		'
		'DisplayPaletteMenu
		'
		Me.DisplayPaletteMenu.Name = "DisplayPaletteMenu"
		Me.DisplayPaletteMenu.ShortcutKeys = System.Windows.Forms.Keys.F7
		Me.DisplayPaletteMenu.Size = New System.Drawing.Size(261, 22)
		Me.DisplayPaletteMenu.Text = "Display &Palette"
		'
		'ActorMenuSeparator2
		'
		Me.ActorMenuSeparator2.Name = "ActorMenuSeparator2"
		Me.ActorMenuSeparator2.Size = New System.Drawing.Size(258, 6)
		'
		'ExportActorMenu
		'
		Me.ExportActorMenu.Name = "ExportActorMenu"
		Me.ExportActorMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
		Me.ExportActorMenu.Size = New System.Drawing.Size(261, 22)
		Me.ExportActorMenu.Text = "&Export Actor"
		'
		'ImportActorMenu
		'
		Me.ImportActorMenu.Name = "ImportActorMenu"
		Me.ImportActorMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
		Me.ImportActorMenu.Size = New System.Drawing.Size(261, 22)
		Me.ImportActorMenu.Text = "Import &Actor"
		'
		'DataBox
		'
		Me.DataBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.DataBox.BackColor = System.Drawing.SystemColors.Window
		Me.DataBox.Font = New System.Drawing.Font("Consolas", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.DataBox.Location = New System.Drawing.Point(0, 27)
		Me.DataBox.Multiline = True
		Me.DataBox.Name = "DataBox"
		Me.DataBox.ReadOnly = True
		Me.DataBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.DataBox.Size = New System.Drawing.Size(423, 342)
		Me.DataBox.TabIndex = 2
		'
		'InterfaceWindow
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(423, 368)
		Me.Controls.Add(Me.DataBox)
		Me.Controls.Add(Me.MenuBar)
		Me.KeyPreview = True
		Me.MainMenuStrip = Me.MenuBar
		Me.Name = "InterfaceWindow"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.MenuBar.ResumeLayout(False)
		Me.MenuBar.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents MenuBar As System.Windows.Forms.MenuStrip
	Friend WithEvents ProgramMenuMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents InformationMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents CloseMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ActorMainMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents LoadActorMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ActorMenuSeparator1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents DisplayGeneralInformationMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents DisplayImageDataMenu As System.Windows.Forms.ToolStripMenuItem 'This is the data formatted in characters spaced out in a hexadecimal format.
	Friend WithEvents DisplayImageListMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents DisplayMenuItemsMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents DataBox As System.Windows.Forms.TextBox
	Friend WithEvents DisplayPaletteMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents DisplayAnimationRecordsMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents DisplayAnimationRecordListsMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ProgramMenuSeparator1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents TransparencyMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ProgramMenuSeparator2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents ActorMenuSeparator2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents ExportActorMenu As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ImportActorMenu As System.Windows.Forms.ToolStripMenuItem

End Class
