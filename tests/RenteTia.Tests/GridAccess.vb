Imports System.Reflection

''' <summary>
''' Reaches the grid's private fields and methods, where the tests read or set state that its
''' public surface does not show.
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

End Module
