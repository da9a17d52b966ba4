Imports System.Reflection

''' <summary>
''' Answers the dialogs that a click opens, as a user would: each message box with OK (so that
''' HandleError goes on), a file or folder dialog with Choice's path, a color dialog with Choice's
''' color, and any of them with Cancel when Choice is Nothing. Under Mono's Windows Forms a modal
''' dialog runs its own message loop, in which the timer below ticks; no tick comes while one runs,
''' so a dialog's buttons are pressed after the tick, and a message box that they show is answered
''' too. Returned with the message boxes, so that the test fails on them: a dialog cancelled for
''' want of a Choice, and one still open ten seconds after its answer, which is then cancelled.
''' </summary>
Public Module Dialogs

    Public Function Answer(ByVal Click As Action, Optional ByVal Choice As Object = Nothing) As List(Of String)
        Dim Shown As New List(Of String)
        Dim Answered As New Dictionary(Of Form, Date)
        Dim Tick As New Timer With {.Interval = 50}
        AddHandler Tick.Tick, Sub() Array.ForEach(Application.OpenForms.Cast(Of Form).Where(Function(Open) Open.Modal).ToArray, Sub(Open) Reply(Open, Choice, Shown, Answered))
        Tick.Start()
        Try
            Click()
        Finally
            Tick.Dispose()
        End Try
        Return Shown
    End Function

    Private Sub Reply(ByVal Open As Form, ByVal Choice As Object, ByVal Shown As List(Of String), ByVal Answered As Dictionary(Of Form, Date))
        Dim Owner As Object = Member(Open, "owner")
        If Answered.ContainsKey(Open) Then
            If Date.Now > Answered(Open) Then
                Shown.Add(Open.Text & ": still open after its answer")
                Press(Open, Owner, "cancelButton")
                Answered(Open) = Date.MaxValue
            End If
            Return
        End If
        Answered.Add(Open, Date.Now.AddSeconds(10))
        If Member(Open, "msgbox_text") IsNot Nothing Then
            Shown.Add(Open.Text & ": " & CStr(Member(Open, "msgbox_text")))
            Open.DialogResult = DialogResult.OK
        ElseIf Choice Is Nothing Then
            Shown.Add(Open.Text & ": cancelled")
            Press(Open, Owner, "cancelButton")
        ElseIf TypeOf Owner Is ColorDialog Then
            CType(Owner, ColorDialog).Color = CType(Choice, Color)
            Press(Open, Owner, "okButton")
        ElseIf TypeOf Owner Is FolderBrowserDialog Then
            CType(Owner, FolderBrowserDialog).SelectedPath = CStr(Choice)
            Press(Open, Owner, "okButton")
        Else
            ' As a user would, first into the file's folder: the one that the dialog starts in, the Desktop, may not exist.
            Dim FileName As ComboBox = CType(Member(Owner, "fileNameComboBox"), ComboBox)
            Open.BeginInvoke(New MethodInvoker(Sub()
                                                   For Each Typed As String In {IO.Path.GetDirectoryName(CStr(Choice)), CStr(Choice)}
                                                       FileName.Text = Typed
                                                       CType(Member(Owner, "openSaveButton"), Button).PerformClick()
                                                   Next
                                               End Sub))
        End If
    End Sub

    Private Sub Press(ByVal Open As Form, ByVal Owner As Object, ByVal Name As String)
        Open.BeginInvoke(New MethodInvoker(AddressOf CType(Member(Owner, Name), Button).PerformClick))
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
