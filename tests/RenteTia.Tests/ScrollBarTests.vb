Imports System.Diagnostics
Imports System.Reflection
Imports System.Threading

''' <summary>
''' ScrollBarControl's auto-repeat: a held arrow button steps the value on WM_TIMER, which reaches
''' the control through SetTimer in the native stand-in; and the dragged thumb.
''' </summary>
Public Class ScrollBarTests

    Private Shared Sub Send(ByVal bar As ScrollBarControl, ByVal msg As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim m As Message = Message.Create(bar.Handle, msg, New IntPtr(1), New IntPtr((y << 16) Or x))
        GetType(ScrollBarControl).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, New Object() {m})
    End Sub

    ''' <summary>A vertical bar 17 pixels wide and 200 high, value 0 of 0..100, on the shown form.</summary>
    Private Shared Function ShowBar(ByVal form As Form) As ScrollBarControl
        Dim bar As New ScrollBarControl()
        bar.Bounds = New Rectangle(10, 10, 17, 200)
        form.Controls.Add(bar)
        form.Show()
        Application.DoEvents()
        Return bar
    End Function

    Private Shared Function ValueAfter(ByVal bar As ScrollBarControl, ByVal ms As Integer) As Integer
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Thread.Sleep(5)
        End While
        Return bar.Value
    End Function

    <Fact>
    Public Sub HeldArrowButtonRepeatsUntilReleased()
        Using form As New Form()
            Dim bar As ScrollBarControl = ShowBar(form)
            Cursor.Position = bar.PointToScreen(New Point(8, 192))

            Send(bar, &H201, 8, 192)
            Assert.Equal(1, bar.Value)
            Dim held As Integer = ValueAfter(bar, 1500)
            Assert.True(held > 2, "the value moved only to " & held)

            Send(bar, &H202, 8, 192)
            Dim released As Integer = bar.Value
            Assert.Equal(released, ValueAfter(bar, 400))
        End Using
    End Sub

    <Fact>
    Public Sub ADraggedThumbFollowsThePointerUntilItLeavesTheDragArea()
        Using form As New Form()
            Dim bar As ScrollBarControl = ShowBar(form)
            Dim changed As Integer
            AddHandler bar.ValueChanged, Sub() changed += 1

            ' The thumb, 15 pixels of the 166 pixel track, starts below the 17 pixel arrow, and
            ' the other 151 pixels hold the 100 steps: 75 pixels down is half way. The thumb
            ' follows within eight bar widths to the side; beyond, it goes back to where it was.
            Send(bar, &H201, 8, 20)
            Send(bar, &H200, 108, 95)
            Assert.Equal(50, bar.Value)
            Send(bar, &H200, 160, 95)
            Assert.Equal(0, bar.Value)
            Send(bar, &H200, 8, 95)
            Send(bar, &H202, 8, 95)
            Assert.Equal(50, bar.Value)
            Assert.Equal(1, changed)
        End Using
    End Sub

End Class
