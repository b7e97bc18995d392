// Stand-in for the .NET Framework's RegAsm.exe, which cannot be had here.
// It registers nothing: it prints the path it was started as and the arguments it was
// started with, one line a call, so a run shows what RegTool asked for.
using System;
using System.Linq;

internal static class RegAsm
{
    private static void Main(string[] args)
    {
        var quoted = args.Select(a => a.StartsWith("/") && !a.Contains(":") ? a : "\"" + a + "\"");
        Console.WriteLine("{0}: {1}", Environment.GetCommandLineArgs()[0].Replace('\\', '/'), String.Join(" ", quoted));
    }
}
