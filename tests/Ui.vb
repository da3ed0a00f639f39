Imports System.Windows.Forms

''' <summary>Every test runs behind the trial check: the program's main window (its default instance)
''' is shown, as the program starts, before any test touches the program's code.</summary>
Public Class ProgramStarted
    Public Sub New()
        BELVOZA.My.MyProject.Forms.frmMain.Show()
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramStarted)
End Class

''' <summary>
''' Clicks a menu item of the main window and answers the modal dialogs and message boxes it opens,
''' as a user would: each new modal form is passed to the answer, message boxes are noted and closed.
''' </summary>
Friend Class Ui
    Friend Shared Function Click(item As ToolStripMenuItem, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Return Act(AddressOf item.PerformClick, answer)
    End Function

    ''' <summary>Does what a user does (a click, keys typed) and answers what it opens.</summary>
    Friend Shared Function Act(userAction As Action, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim seen As New HashSet(Of Form)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If Not f.Modal OrElse Not f.Visible OrElse Not seen.Add(f) Then Continue For
                    Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                    If text IsNot Nothing Then
                        messages.Add(CStr(text.GetValue(f)))
                        f.Close()
                    ElseIf answer IsNot Nothing Then
                        ' run outside the tick, so that boxes the answer opens are closed too
                        Dim target = f
                        f.BeginInvoke(Sub() answer(target))
                    Else
                        f.DialogResult = DialogResult.Cancel
                    End If
                Next
            End Sub
        t.Start()
        userAction()
        t.Stop()
        Return messages
    End Function

    ''' <summary>Fills DlgFolder and presses OK.</summary>
    Friend Shared Function Folders(folder1 As String, Optional folder2 As String = "", Optional pattern As String = "*.inp") As Action(Of Form)
        Return Sub(f)
                   Dim dlg = DirectCast(f, DlgFolder)
                   dlg.TxtFolder1.Text = folder1
                   dlg.TxtFolder2.Text = folder2
                   dlg.TxtExt.Text = pattern
                   dlg.OK_Button.PerformClick()
               End Sub
    End Function

    ''' <summary>Types a file name into an open or save dialog and presses its Open or Save button;
    ''' any other dialog the menu shows (such as DlgSheetName) goes to other.</summary>
    Friend Shared Function FileName(name As String, Optional other As Action(Of Form) = Nothing) As Action(Of Form)
        Return Sub(f)
                   Dim box = f.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                   If box Is Nothing Then
                       other(f)
                       Return
                   End If
                   box.Text = name
                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub
    End Function

    ''' <summary>Types text into the active cell of the spreadsheet and presses Enter, through the
    ''' control's own key handling (X has no window manager here to give it the keyboard focus).</summary>
    Friend Shared Sub Type(spread As Control, text As String)  ' a combo cell picks the item the text starts
        Const flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim t = spread.GetType()
        t.GetMethod("OnKeyPress", flags).Invoke(spread, {New KeyPressEventArgs(text(0))})
        Dim editor As Control = t.GetField("textEditor", flags).GetValue(spread)
        If editor.Visible Then editor.Text = text Else editor = t.GetField("comboEditor", flags).GetValue(spread)
        t.GetMethod("EditorKeyDown", flags).Invoke(spread, {editor, New KeyEventArgs(Keys.Enter)})
    End Sub

    ''' <summary>Presses a key on the spreadsheet, through the control's own key handling.</summary>
    Friend Shared Sub Press(spread As Control, key As Keys)
        spread.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(spread, {New KeyEventArgs(key)})
    End Sub
End Class
