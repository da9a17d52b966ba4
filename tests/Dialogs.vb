Imports System.Reflection

''' <summary>
''' Answers the dialogs that a click opens, as a user would: each message box with OK (so that
''' HandleError goes on), a file or folder dialog with Choice's path, a color dialog with Choice's
''' color, and any of them with Cancel when Choice is Nothing. Under Mono's Windows Forms a modal
''' dialog runs its own message loop, in which the timer below ticks.
''' </summary>
Public Module Dialogs

    Public Function Answer(ByVal Click As Action, Optional ByVal Choice As Object = Nothing) As List(Of String)
        Dim Shown As New List(Of String)
        Dim Tick As New Timer With {.Interval = 50}
        AddHandler Tick.Tick, Sub() Array.ForEach(Application.OpenForms.Cast(Of Form).Where(Function(Open) Open.Modal).ToArray, Sub(Open) Reply(Open, Choice, Shown))
        Tick.Start()
        Try
            Click()
        Finally
            Tick.Dispose()
        End Try
        Return Shown
    End Function

    Private Sub Reply(ByVal Open As Form, ByVal Choice As Object, ByVal Shown As List(Of String))
        Dim Owner As Object = Member(Open, "owner")
        If Owner Is Nothing Then
            Shown.Add(Open.Text & ": " & CStr(Member(Open, "msgbox_text")))
            Open.DialogResult = DialogResult.OK
        ElseIf Choice Is Nothing Then
            Open.DialogResult = DialogResult.Cancel
        ElseIf TypeOf Owner Is ColorDialog Then
            CType(Owner, ColorDialog).Color = CType(Choice, Color)
            CType(Member(Owner, "okButton"), Button).PerformClick()
        ElseIf TypeOf Owner Is FolderBrowserDialog Then
            CType(Owner, FolderBrowserDialog).SelectedPath = CStr(Choice)
            CType(Member(Owner, "okButton"), Button).PerformClick()
        Else
            CType(Member(Owner, "fileNameComboBox"), ComboBox).Text = CStr(Choice)
            CType(Member(Owner, "openSaveButton"), Button).PerformClick()
        End If
    End Sub

    ''' <summary>Reads a field that Mono's dialogs, or the window's menu items, keep to themselves.</summary>
    Public Function Member(ByVal Item As Object, ByVal Name As String) As Object
        Dim Kind As Type = Item.GetType
        Do While Kind IsNot Nothing
            Dim Found As FieldInfo = Kind.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If Found IsNot Nothing Then Return Found.GetValue(Item)
            Kind = Kind.BaseType
        Loop
        Return Nothing
    End Function

End Module
