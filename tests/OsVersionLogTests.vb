''' <summary>
''' Checks the report that GetOSVerInfoVB6 writes: a timestamp, an OS section, a framework section
''' built from registry keys, and an application file section. The constructor runs before each test
''' and seeds the registry keys that the framework rows are read from. The OS caption is checked
''' against /etc/os-release. Lines are read back with the system's default encoding.
''' </summary>
Public Class OsVersionLogTests
    Inherits TempFolderTest

    Public Sub New()
        ' Mono's registry store, in a folder of the test output, with the keys that .NET Framework
        ' setup writes on Windows.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "registry"))
        ' The test at 681 deletes this tree, and the constructor runs again for each test, so the
        ' keys are always back in place.
        Dim ndp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP")
        ' Install 1 is expected to read as installed, a 1041 subkey adds the language pack row,
        ' and Install 0 reads as not installed.
        ndp.CreateSubKey("v4\Client").SetValue("Install", 1)
        ndp.CreateSubKey("v4\Client\1041").SetValue("Install", 1)
        ndp.CreateSubKey("v3.5").SetValue("Install", 0)
        ' A version key without "client", which the log skips.
        ndp.CreateSubKey("v4.0").SetValue("", "deprecated")
    End Sub

    <Fact>
    Public Sub GetOSVerInfoVB6_WritesOsFrameworkAndApplicationFiles()
        Dim log As String = IO.Path.Combine(Folder, "os.log")
        ' Skips the 12-character "PRETTY_NAME=" prefix and trims the quotes, giving the caption
        ' the report is expected to show.
        Dim caption As String = IO.File.ReadAllLines("/etc/os-release").First(Function(l) l.StartsWith("PRETTY_NAME=")).Substring(12).Trim(""""c)

        Call New fentaRio.GL_CommonVB6().GetOSVerInfoVB6(log)

        Dim lines As String() = IO.File.ReadAllLines(log, Text.Encoding.Default)
        Assert.Matches("^\d{4}/\d{2}/\d{2}\(.+\) \d{2}:\d{2}:\d{2}$", lines(0))
        Assert.Equal("◆ ＯＳ情報", lines(2))
        Assert.StartsWith("    " & caption & "  ( ", lines(3))
        Dim fw As Integer = Array.IndexOf(lines, "* -- [FW] -- *")
        Dim app As Integer = Array.IndexOf(lines, "* -- [APP] -- *")
        ' The framework section comes after the OS lines and before the application section.
        Assert.InRange(fw, 4, app)
        Dim fwRows As String = String.Join(vbLf, lines, fw, app - fw)
        Assert.Contains("*** -- HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup\NDP -- ***", fwRows)
        Assert.Matches("v3\.5 +インストールされていない", fwRows)
        Assert.Matches("v4 +インストール済", fwRows)
        Assert.Matches("v4 +日本語化パックインストール済", fwRows)
        Assert.DoesNotContain("v4.0", fwRows)
        Assert.DoesNotContain("取得できませんでした", fwRows)
        Dim fileVersion As String = Diagnostics.FileVersionInfo.GetVersionInfo(GetType(fentaRio.GL_CommonVB6).Assembly.Location).FileVersion
        ' Application rows give the file name padded to 35 columns, then its file version padded
        ' to 29.
        Assert.Contains(lines.Skip(app), Function(l) l.StartsWith("fentaRio.dll".PadRight(35) & fileVersion.PadRight(29)))
    End Sub

    <Fact>
    Public Sub GetOSVerInfoVB6_NoFrameworkKeyWritesFailureRow()
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\NET Framework Setup\NDP")
        Dim log As String = IO.Path.Combine(Folder, "os.log")

        Call New fentaRio.GL_CommonVB6().GetOSVerInfoVB6(log)

        Dim lines As String() = IO.File.ReadAllLines(log, Text.Encoding.Default)
        Dim fw As Integer = Array.IndexOf(lines, "* -- [FW] -- *")
        Dim app As Integer = Array.IndexOf(lines, "* -- [APP] -- *")
        ' With no NDP key, the section holds only the parent key's header, the failure text and a
        ' blank line.
        Assert.Equal({"*** -- HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup -- ***", "取得できませんでした", ""}, lines.Skip(fw + 1).Take(app - fw - 1).Select(Function(l) l.Trim()))
        Assert.Contains(lines.Skip(app), Function(l) l.StartsWith("fentaRio.dll "))
    End Sub

    <Fact>
    Public Sub GetOSVerInfoVB6_MissingFolderWritesBesideProgram()
        Dim besideProgram As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(fentaRio.GL_CommonVB6).Assembly.Location), "OSVersion.log")
        ' The file is deleted before and after the call so the test sees only the file written by
        ' this run.
        IO.File.Delete(besideProgram)

        ' When the log folder cannot be used, the report is written as OSVersion.log next to the
        ' program's assembly.
        Call New fentaRio.GL_CommonVB6().GetOSVerInfoVB6(IO.Path.Combine(Folder, "missing", "os.log"))

        Assert.True(IO.File.Exists(besideProgram))
        IO.File.Delete(besideProgram)
    End Sub
End Class
