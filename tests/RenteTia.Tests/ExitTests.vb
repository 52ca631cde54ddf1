''' <summary>
''' A program that shows a grid ends when it says so, while the grid's timers run. Each way runs in
''' a mono of its own, on a small program written here whose Main calls EndsThisWay.
''' </summary>
Public Class ExitTests

    ''' <summary>The program's body: a grid, shown or never parented, and one way to end.</summary>
    Public Shared Sub EndsThisWay(ByVal args As String())
        Dim grid As New grdView()
        If args(0) = "unparented" Then Return
        Dim form As New Form()
        form.Controls.Add(grid)
        form.Show()
        For i As Integer = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Next
        If args(0) = "exit" Then Environment.Exit(0)
    End Sub

    <Fact>
    Public Sub EnvironmentExitAndTheEndOfMainEndTheProgram()
        Dim folder As String = IO.Path.GetDirectoryName(GetType(ExitTests).Assembly.Location)
        Dim builder = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("EndsThisWay"), Reflection.Emit.AssemblyBuilderAccess.Save, folder)
        Dim program = builder.DefineDynamicModule("EndsThisWay", "EndsThisWay.exe").DefineType("Program")
        Dim main = program.DefineMethod("Main", Reflection.MethodAttributes.Public Or Reflection.MethodAttributes.Static, Nothing, New Type() {GetType(String())})
        Dim il = main.GetILGenerator()
        il.Emit(Reflection.Emit.OpCodes.Ldarg_0)
        il.Emit(Reflection.Emit.OpCodes.Call, GetType(ExitTests).GetMethod("EndsThisWay"))
        il.Emit(Reflection.Emit.OpCodes.Ret)
        program.CreateType()
        builder.SetEntryPoint(main)
        builder.Save("EndsThisWay.exe")

        For Each way As String In {"exit", "return", "unparented"}
            Using child As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", """" & IO.Path.Combine(folder, "EndsThisWay.exe") & """ " & way) With {.UseShellExecute = False})
                Dim ended As Boolean = child.WaitForExit(10000)
                If Not ended Then child.Kill()
                Assert.True(ended AndAlso child.ExitCode = 0, way & " left the program running or failing")
            End Using
        Next
    End Sub

End Class
