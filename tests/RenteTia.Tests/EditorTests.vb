Imports System.Reflection

''' <summary>
''' The rules the grid's in-cell editors rest on: MaskedTextInput's key filter and the
''' DateEntryControl's value parsing.
''' </summary>
Public Class EditorTests

    ''' <summary>Sends one typed character through the box's own OnKeyPress; True when refused.</summary>
    Private Shared Function Refused(ByVal box As Control, ByVal ch As Char) As Boolean
        Dim e As New KeyPressEventArgs(ch)
        box.GetType().GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {e})
        Return e.Handled
    End Function

    <Fact>
    Public Sub EditMaskFiltersTypedCharacters()
        Dim box As New MaskedTextInput()
        box.EditMask = EditMask.Numeric
        Assert.True(Refused(box, "a"c))
        Assert.False(Refused(box, "7"c))

        box.EditMask = EditMask.PositiveIntegers
        Assert.True(Refused(box, "-"c))

        ' Integers take one minus, and only at the start.
        box.EditMask = EditMask.Integers
        box.Text = "12"
        box.SelectionStart = 2
        Assert.True(Refused(box, "-"c))

        ' Upper accepts either case and hands on the upper-case character.
        box.EditMask = EditMask.Upper
        Dim e As New KeyPressEventArgs("q"c)
        box.GetType().GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {e})
        Assert.False(e.Handled)
        Assert.Equal("Q"c, e.KeyChar)
    End Sub

    <Fact>
    Public Sub DecimalLengthLimitsDigitsAfterTheSeparator()
        Dim box As New MaskedTextInput()
        box.EditMask = EditMask.Numeric
        box.DecimalLength = 2
        box.Text = "3.14"
        box.SelectionStart = 4
        Assert.True(Refused(box, "5"c))
        ' Before the separator there is room.
        box.SelectionStart = 0
        Assert.False(Refused(box, "5"c))
        ' A second separator is refused.
        Assert.True(Refused(box, "."c))

        ' DecimalLength 0 forbids the separator altogether.
        box.Text = "3"
        box.DecimalLength = 0
        box.SelectionStart = 1
        Assert.True(Refused(box, "."c))
    End Sub

    <Fact>
    Public Sub TextFromTheGridIsCheckedOnceAgainstTheMask()
        Dim box As New MaskedTextInput()
        box.EditMask = EditMask.PositiveIntegers
        box.KeyFromGrid = True
        box.Text = "x"
        Assert.Equal("", box.Text)
        ' The flag is spent by the first change: the next text is taken as it is.
        box.KeyFromGrid = True
        box.Text = "4"
        box.Text = "y"
        Assert.Equal("y", box.Text)

        box.EditMask = EditMask.Lower
        box.KeyFromGrid = True
        box.Text = "AB"
        Assert.Equal("ab", box.Text)
    End Sub

    <Fact>
    Public Sub DateValueIsStoredYearFirstWhateverTheBoxOrder()
        Dim dt As New DateEntryControl()
        dt.DateSeparator = "-"
        dt.DateFormat = DateFormat.DMY
        dt.Value = "2026-03-05"
        Assert.Equal("2026-03-05", dt.Value)

        ' Text that is no date leaves the value as it was.
        dt.Value = "not a date"
        Assert.Equal("2026-03-05", dt.Value)

        ' A blank value clears the control.
        dt.Value = " "
        Assert.Equal("", Trim(dt.Value))
    End Sub

End Class
