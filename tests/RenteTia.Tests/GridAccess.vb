Imports System.Reflection

''' <summary>
''' Reaches the grid's private fields and methods, where the tests read or set state that its
''' public surface does not show, and the key state that Control.ModifierKeys reads.
''' </summary>
Friend Module GridAccess

    Function Field(ByVal grid As grdView, ByVal name As String) As Object
        Return GetType(grdView).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(grid)
    End Function

    Sub SetField(ByVal grid As grdView, ByVal name As String, ByVal value As Object)
        GetType(grdView).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(grid, value)
    End Sub

    Function Invoke(ByVal grid As grdView, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return GetType(grdView).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, args)
    End Function

    ''' <summary>The selected ranges as "firstRow,firstCol-lastRow,lastCol" joined by spaces.</summary>
    Function Selection(ByVal grid As grdView) As String
        Dim parts As New List(Of String)
        For Each r As RenteTia.CellRange In CType(Field(grid, "_selectedRanges"), Collection)
            parts.Add(r.FirstRow & "," & r.FirstCol & "-" & r.LastRow & "," & r.LastCol)
        Next
        Return String.Join(" ", parts)
    End Function

    ''' <summary>
    ''' Holds a modifier key (Keys.ShiftKey or Keys.ControlKey) down or lets it go in the key state
    ''' that Control.ModifierKeys reads: Mono's X11 keyboard table.
    ''' </summary>
    Sub Hold(ByVal key As Keys, ByVal down As Boolean)
        Dim x11 As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        Dim keyboard As Object = x11.GetField("Keyboard", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim table As Byte() = CType(keyboard.GetType().GetField("key_state_table", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(keyboard), Byte())
        table(key) = If(down, CByte(&H80), CByte(0))
    End Sub

End Module
