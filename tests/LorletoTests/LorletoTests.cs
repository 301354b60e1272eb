/*
 * Runs Lorleto.exe under Mono as a child process and checks four commands by their effects. cpy
 * copies a file, upg extracts each zip in a folder into a destination and starts a program, sit
 * starts the program registered for itunes.exe, and cih ends a process named iTunesHelper. Each
 * test works in a fresh temp directory. Run builds the mono command line and returns the exit
 * code, and MarkerProgram writes a shell script that only creates a marker file, so a test can
 * tell that it ran.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using ICSharpCode.SharpZipLib.Zip;
using Xunit;

public class LorletoTests
{
    static readonly string ExeDir = AppDomain.CurrentDomain.BaseDirectory;

    static string NewTempDir()
    {
        // The "N" format gives 32 hex digits with no hyphens, so each test gets its own folder.
        string dir = Path.Combine(Path.GetTempPath(), "lorleto-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        return dir;
    }

    // A program that only leaves Marker behind, to show that it was started.
    static string MarkerProgram(string dir, string marker)
    {
        string script = Path.Combine(dir, "app.sh");
        File.WriteAllText(script, "#!/bin/sh\ntouch '" + marker + "'\n");
        // WriteAllText creates a file without the execute bit; waiting ensures chmod has finished
        // before the script is used.
        Process.Start("chmod", "+x \"" + script + "\"").WaitForExit();
        return script;
    }

    // Runs the exe under Mono as a user does, with MONO_IOMAP=all for its backslash paths.
    static int Run(string exe, params string[] args)
    {
        // Each argument is wrapped in double quotes so a path with spaces stays one argument.
        var info = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", Array.ConvertAll(args, a => "\"" + a + "\"")));
        info.UseShellExecute = false;
        info.EnvironmentVariables["MONO_IOMAP"] = "all";
        using (Process p = Process.Start(info))
        {
            // A run that has not exited after 60 seconds fails the test instead of hanging it.
            Assert.True(p.WaitForExit(60000));
            return p.ExitCode;
        }
    }

    [Fact]
    public void CpyCopiesTheFileAndFailsOnAMissingSource()
    {
        string dir = NewTempDir();
        string src = Path.Combine(dir, "a.txt"), dest = Path.Combine(dir, "b.txt");
        File.WriteAllText(src, "song");
        File.WriteAllText(dest, "old");
        // dest already holds "old", so exit code 0 plus the new content shows that cpy overwrites.
        Assert.Equal(0, Run(Path.Combine(ExeDir, "Lorleto.exe"), "cpy", src, dest));
        Assert.Equal("song", File.ReadAllText(dest));
        Assert.Equal(1, Run(Path.Combine(ExeDir, "Lorleto.exe"), "cpy", Path.Combine(dir, "none.txt"), dest));
    }

    [Fact]
    public void UpgExtractsEachZipDeletesItAndStartsTheApp()
    {
        string dir = NewTempDir();
        string appDir = Path.Combine(dir, "app"), upgrade = Path.Combine(dir, "upgrade"), dest = Path.Combine(dir, "dest");
        Directory.CreateDirectory(appDir);
        Directory.CreateDirectory(upgrade);
        Directory.CreateDirectory(dest);
        // The run leaves Lorleto.exe.old beside the program it runs, so a private copy in appDir
        // keeps ExeDir untouched.
        foreach (string name in new[] { "Lorleto.exe", "ICSharpCode.SharpZipLib.dll" })
            File.Copy(Path.Combine(ExeDir, name), Path.Combine(appDir, name));
        string content = Path.Combine(dir, "content");
        Directory.CreateDirectory(content);
        File.WriteAllText(Path.Combine(content, "new.txt"), "new version");
        // recurse false and an empty filter zip only the files directly in content, here new.txt.
        new FastZip().CreateZip(Path.Combine(upgrade, "update.zip"), content, false, "");
        string marker = Path.Combine(dir, "started");

        // The fourth argument names no running process; the last is the program upg should start.
        Assert.Equal(0, Run(Path.Combine(appDir, "Lorleto.exe"), "upg", upgrade, dest, "NoSuchProcessHere", MarkerProgram(dir, marker)));

        Assert.Equal("new version", File.ReadAllText(Path.Combine(dest, "new.txt")));
        Assert.False(File.Exists(Path.Combine(upgrade, "update.zip")));
        Assert.True(File.Exists(Path.Combine(appDir, "Lorleto.exe.old")));
        // The app is started without waiting, so this polls up to 100 times at 100 ms, about 10
        // seconds.
        for (int i = 0; i < 100 && !File.Exists(marker); i++)
            Thread.Sleep(100);
        Assert.True(File.Exists(marker));
    }

    [Fact]
    public void UpgReportsAFailedExtractionAndPutsTheProgramBack()
    {
        string dir = NewTempDir();
        string upgrade = Path.Combine(dir, "upgrade");
        Directory.CreateDirectory(upgrade);
        foreach (string name in new[] { "Lorleto.exe", "ICSharpCode.SharpZipLib.dll" })
            File.Copy(Path.Combine(ExeDir, name), Path.Combine(dir, name));
        // A text file with a .zip name makes extraction fail, and dest is dir itself.
        File.WriteAllText(Path.Combine(upgrade, "update.zip"), "not a zip");

        Assert.Equal(1, Run(Path.Combine(dir, "Lorleto.exe"), "upg", upgrade, dir, "NoSuchProcessHere", "/bin/true"));

        Assert.True(File.Exists(Path.Combine(dir, "Lorleto.exe")));
        Assert.True(File.Exists(Path.Combine(dir, "ICSharpCode.SharpZipLib.dll")));
    }

    [Fact]
    public void SitStartsTheRegisteredProgramAndReturnsWhenItHasExited()
    {
        // Mono's emulated registry, one folder a key, names the program that stands for iTunes.
        string dir = NewTempDir();
        // One folder per key, mirroring ClassesRoot\applications\itunes.exe\shell\open\command.
        string command = Path.Combine(dir, "ClassesRoot", "applications", "itunes.exe", "shell", "open", "command");
        Directory.CreateDirectory(command);
        string marker = Path.Combine(dir, "started");
        // name="" is the key's default value; &quot; puts the program path in quotes.
        File.WriteAllText(Path.Combine(command, "values.xml"),
            "<values><value name=\"\" type=\"string\">&quot;" + MarkerProgram(dir, marker) + "&quot;</value></values>");
        // Run's ProcessStartInfo copies this process's environment, so the child sees the emulated
        // registry.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", dir);

        Assert.Equal(0, Run(Path.Combine(ExeDir, "Lorleto.exe"), "sit"));
        Assert.True(File.Exists(marker));
    }

    [Fact]
    public void CihKillsTheRunningHelper()
    {
        // A plain process named iTunesHelper stands in for the iTunes helper program.
        string helper = Path.Combine(NewTempDir(), "iTunesHelper");
        // A copy of sleep under this name runs with the process name cih looks for, and 120 keeps
        // it alive past the test.
        File.Copy("/bin/sleep", helper);
        Process.Start("chmod", "+x \"" + helper + "\"").WaitForExit();
        using (Process p = Process.Start(new ProcessStartInfo(helper, "120") { UseShellExecute = false }))
        {
            // Gives the helper time to start before cih searches for it.
            Thread.Sleep(300);
            Assert.Equal(0, Run(Path.Combine(ExeDir, "Lorleto.exe"), "cih"));
            Assert.True(p.WaitForExit(10000));
        }
    }
}
