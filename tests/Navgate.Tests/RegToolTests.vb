''' <summary>
''' Runs the built RegTool.exe under mono against the RegAsm stand-in, which prints what it was asked.
''' </summary>
Public Class RegToolTests

    ''' <summary>
    ''' Finds the repository root by climbing from the test's base directory until a folder holds
    ''' Navgate.sln, so that file must sit in the base directory or one of its ancestors. It then
    ''' runs RegTool.exe from the base directory under mono and returns its standard output as
    ''' lines.
    ''' </summary>
    Private Shared Function Run(ParamArray args As String()) As String()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(root, "Navgate.sln"))
            ' The trailing separator is trimmed first because GetDirectoryName("a/b/") only drops
            ' the separator and gives "a/b". Trimmed, it gives "a", one level up.
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        ' Only the executable path is quoted, and the arguments are joined with single spaces, so
        ' an argument containing a space would reach RegTool as two.
        Dim psi As New Diagnostics.ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RegTool.exe") & """ " & String.Join(" ", args))
        ' Shell execution must be off for the output redirection and the environment variables
        ' below to apply.
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        ' windir points into stubs/RegAsm/bin/windir under the repository root. The assertions
        ' only check how the printed RegAsm.exe path ends.
        psi.EnvironmentVariables("windir") = IO.Path.Combine(root, "stubs", "RegAsm", "bin", "windir")
        ' MONO_IOMAP=all lets mono match Windows-style paths regardless of case and backslashes.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Diagnostics.Process.Start(psi)
            ' Reading to the end before waiting keeps the child from blocking on a full output
            ' pipe.
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    <Fact>
    Public Sub RegistersPlainNameThroughV2Folder()
        Dim lines = Run("Foo")
        Assert.Equal(1, lines.Length)
        ' With no switch the v2.0.50727 folder is used. "Foo" becomes "Foo.dll" with /codebase and
        ' a /tlb of the same base name.
        Assert.EndsWith("/v2.0.50727/RegAsm.exe: ""Foo.dll"" /codebase ""/tlb:Foo.tlb""", lines(0))
    End Sub

    <Fact>
    Public Sub UnregistersWithU()
        ' /u puts /unregister before the assembly and leaves the rest of the command as in
        ' registration.
        Assert.EndsWith("/v2.0.50727/RegAsm.exe: /unregister ""Foo.dll"" /codebase ""/tlb:Foo.tlb""", Run("/u", "Foo").Single())
    End Sub

    <Fact>
    Public Sub UsesV4FolderWithSwitchAfterName()
        ' "/4" placed after the name still selects v4.0.30319, so the switch applies regardless of
        ' its position.
        Assert.EndsWith("/v4.0.30319/RegAsm.exe: ""Foo.dll"" /codebase ""/tlb:Foo.tlb""", Run("Foo", "/4").Single())
    End Sub

    <Fact>
    Public Sub RegistersComponentsOneAtATimeInOrder()
        ' Two names give two RegAsm calls, one output line each, in argument order.
        Dim lines = Run("Foo", "Bar")
        Assert.Equal(2, lines.Length)
        Assert.EndsWith("""Foo.dll"" /codebase ""/tlb:Foo.tlb""", lines(0))
        Assert.EndsWith("""Bar.dll"" /codebase ""/tlb:Bar.tlb""", lines(1))
    End Sub

End Class
