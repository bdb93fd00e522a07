<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program as a user does: the main window opened as My.Application opens it, text in
''' its box, its buttons and menus pressed, its dialogs answered. Every window a test opens is closed
''' after it, and a message box fails the test instead of waiting for a person.
''' </summary>
Public MustInherit Class UiTest
    Implements IDisposable

    Public Shared ReadOnly Sentences As String() = {
        "The dog went to the park.", "I looked at the stars.", "She is interested in science.",
        "We can not go on like this.", "My friend gave up the book.", "They came to school by bus.",
        "He thinks of his family every day.", "It is important to protect the environment.",
        "The children played in the big park.", "You must listen to your teacher.",
        "We looked at the beautiful stars in the sky.", "The cat ate the fish.",
        "Many people live in the city.", "I want to read a good book.",
        "She found out the truth about the old house.", "They depend on their parents for money.",
        "The man stood up and left the room.", "We will keep the dog in the house.",
        "He brought his friend to the party.", "It was a good day for a walk."}

    Private ReadOnly guard As New Timer With {.Interval = 100}
    Private boxes As Integer

    Protected Sub New()
        AddHandler guard.Tick,
            Sub()
                For Each box In OpenForms().Where(Function(x) x.GetType().Name = "MessageBoxForm")
                    boxes += 1
                    box.Close()
                Next
            End Sub
        guard.Start()
    End Sub

    Protected Shared Function OpenForms() As List(Of Form)
        Return Application.OpenForms.Cast(Of Form)().ToList()
    End Function

    ''' <summary>Opens the main window and presses one of its buttons with text in the box.</summary>
    Protected Shared Function Press(ByVal text As String, ByVal button As String) As frmReadLight
        Dim f As New frmReadLight()
        f.txtData.Text = text
        CType(f.pnlMenu.Controls(button), Button).PerformClick()
        Return f
    End Function

    Protected Shared Function Analyse(ByVal text As String) As frmReadLight
        Return Press(text, "cmdAnalysis")
    End Function

    ''' <summary>Answers the next dialog the program opens: answer gets it once it is shown.</summary>
    Protected Shared Sub OnDialog(ByVal answer As Action(Of Form))
        Dim known = OpenForms()
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick,
            Sub()
                Dim dlg = OpenForms().FirstOrDefault(Function(x) x.Visible AndAlso Not known.Contains(x))
                If dlg IsNot Nothing Then
                    t.Dispose()
                    answer(dlg)
                End If
            End Sub
        t.Start()
    End Sub

    Protected Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal test As Func(Of T, Boolean)) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso test(CType(c, T)) Then Return CType(c, T)
            Dim inner = Find(c, test)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Protected Shared Sub Click(ByVal dlg As Form, ByVal text As String)
        Find(Of Button)(dlg, Function(b) b.Text = text).PerformClick()
    End Sub

    ''' <summary>Answers a file dialog with a file name and its Save button.</summary>
    Protected Shared Sub SaveAs(ByVal path As String)
        OnDialog(Sub(dlg)
                     Find(Of ComboBox)(dlg, Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                     Click(dlg, "Save")
                 End Sub)
    End Sub

    ''' <summary>True where a picture holds a colour: g_color(9) for the histogram's bars, g_color(3) for its line.</summary>
    Protected Shared Function Shows(ByVal img As Image, ByVal colour As Color) As Boolean
        Dim bmp As New Bitmap(img)
        For x = 0 To bmp.Width - 1
            For y = 0 To bmp.Height - 1
                If bmp.GetPixel(x, y).ToArgb() = colour.ToArgb() Then Return True
            Next
        Next
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        guard.Dispose()
        For Each frm In OpenForms()
            frm.Dispose()
        Next
        Assert.True(boxes = 0, "a message box opened")
    End Sub

End Class
