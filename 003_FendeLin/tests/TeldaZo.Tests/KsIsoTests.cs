/*
 * Tests KsIso's ISO and archive methods against a new temporary "Photos" tree for each test. The
 * tree holds a short text file and a larger binary in a subfolder whose names contain spaces. The
 * tests check the exact result texts, which FormMain matches by their start. They read the ISO
 * back with DiscUtils, list the ZIP entries, and open the 7z through bash.
 */
using System.Diagnostics;
using System.IO.Compression;
using DiscUtils.Iso9660;
using FendeLin.TeldaZo;

namespace TeldaZo.Tests;

/// <summary>KsIso as FormMain calls it.</summary>
public class KsIsoTests : IDisposable
{
    /// <summary>
    /// xUnit makes a new instance for every test, so each test gets its own folder and no test sees
    /// another's files.
    /// </summary>
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "tz_" + Guid.NewGuid().ToString("N"));
    private readonly string _src;

    public KsIsoTests()
    {
        _src = Path.Combine(_dir, "Photos");
        Directory.CreateDirectory(Path.Combine(_src, "sub dir"));
        File.WriteAllText(Path.Combine(_src, "a.txt"), "alpha");
        // The 70000 bytes count 0 to 255 over and over. That spans many image blocks, so the
        // read-back compares data across block boundaries.
        File.WriteAllBytes(Path.Combine(_src, "sub dir", "long file name.bin"), Enumerable.Range(0, 70000).Select(i => (byte)i).ToArray());
    }

    /// <summary>
    /// The recursive delete also removes any image or archive the test left behind.
    /// </summary>
    public void Dispose() => Directory.Delete(_dir, true);

    private string Dest(string ext) => Path.Combine(_dir, "Photos" + ext);

    [Fact]
    public void MakeIsoFile2_WritesImageThatReadsBack_AndReportsPercent()
    {
        KsIso ksIso = new();
        // CreateKsMmf must come first, because MakeIsoFile2 opens the Up and Down maps by the name
        // it returns.
        string mapName = ksIso.CreateKsMmf();

        Assert.Equal("Complete", ksIso.MakeIsoFile2(Dest(".iso"), "Photos", _src, mapName));

        // Once the last block is written, done equals totalBlocks, so the final report is 100.
        // TrimEnd removes the zero characters that follow the text in the map.
        Assert.Equal(100, int.Parse(ksIso.C_KsMmfUp.Read().TrimEnd('\0')));
        using FileStream fs = File.OpenRead(Dest(".iso"));
        // The second argument reads the Joliet names, so names with spaces and long names resolve.
        CDReader cd = new(fs, true);
        Assert.Equal("Photos", cd.VolumeLabel);
        Assert.Equal("alpha", new StreamReader(cd.OpenFile("a.txt", FileMode.Open)).ReadToEnd());
        Assert.Equal(File.ReadAllBytes(Path.Combine(_src, "sub dir", "long file name.bin")), ReadAll(cd.OpenFile(@"sub dir\long file name.bin", FileMode.Open)));
    }

    [Fact]
    public void Cancel_StopsBothMethods_WithTheirTexts_AndLeavesNoImage()
    {
        KsIso ksIso = new();
        string mapName = ksIso.CreateKsMmf();
        // Cancel is already in the Down map, so the first check in MakeIsoFile2's loop stops it
        // before any block is read.
        ksIso.C_KsMmfDown.Write("Cancel");
        Assert.Equal("Canceled by user", ksIso.MakeIsoFile2(Dest(".iso"), "Photos", _src, mapName));

        // The token is already canceled. The two methods return different texts, and both must
        // stay as they are.
        Assert.Equal("Canceled by the user", ksIso.MakeIsoFile(Dest(".iso"), "Photos", _src, new Progress<int>(), new CancellationToken(true)));
        // The canceled run closes and deletes the file it had just created.
        Assert.False(File.Exists(Dest(".iso")));
    }

    [Fact]
    public void MissingSource_IsReported()
    {
        string missing = Path.Combine(_dir, "Missing");
        // The ISO and ZIP paths report a missing source with the same prefix.
        Assert.StartsWith("Directory(File) does not exist", new KsIso().MakeIsoFile(Dest(".iso"), "Missing", missing, new Progress<int>(), CancellationToken.None));
        Assert.StartsWith("Directory(File) does not exist", new KsIso().MakeZip(Dest(".zip"), missing, new Progress<string>()));
    }

    [Fact]
    public void TargetInUse_GivesTheTextFormMainMatches()
    {
        using FileStream held = new(Dest(".iso"), FileMode.Create, FileAccess.ReadWrite, FileShare.None);
        // FileShare.None makes creating the target fail with a sharing violation. ErrorText turns
        // that into the Windows wording on every platform.
        Assert.StartsWith("The process cannot access the file", new KsIso().MakeIsoFile(Dest(".iso"), "Photos", _src, new Progress<int>(), CancellationToken.None));
    }

    [Fact]
    public void MakeZip_ReplacesTargetWithFolderContents()
    {
        // MakeZip deletes this old file first. ZipFile.CreateFromDirectory would otherwise fail on
        // an existing target.
        File.WriteAllText(Dest(".zip"), "old");

        Assert.Equal("Complete", new KsIso().MakeZip(Dest(".zip"), _src, new Progress<string>()));

        using ZipArchive zip = ZipFile.OpenRead(Dest(".zip"));
        // Separators are made uniform and the names sorted, so the check depends on neither
        // platform nor entry order.
        Assert.Equal(new[] { "a.txt", "sub dir/long file name.bin" }, zip.Entries.Select(e => e.FullName.Replace('\\', '/')).OrderBy(n => n));
    }

    [Fact]
    public void MakeZip2_7zWithPassword_OpensOnlyWithIt()
    {
        // Key-file passwords may hold backslashes and quotes.
        const string password = @"pass \\word ""x\";
        // Backslashes before a quote and at the end exercise both escaping branches of MakeZip2.
        Assert.Equal("Complete", new KsIso().MakeZip2(Dest(".7z"), _src, SevenZipStandIn(), new Progress<string>(), password));

        // A wrong password must make the archive test fail.
        Assert.NotEqual(0, Run7z($"t \"{Dest(".7z")}\"", "wrong"));
        // Extraction with the right password must succeed.
        Assert.Equal(0, Run7z($"x -y \"-o{Path.Combine(_dir, "out")}\" \"{Dest(".7z")}\"", password));
        Assert.Equal("alpha", File.ReadAllText(Path.Combine(_dir, "out", "a.txt")));
    }

    private static byte[] ReadAll(Stream s)
    {
        using MemoryStream ms = new();
        s.CopyTo(ms);
        return ms.ToArray();
    }

    /// <summary>stubs/7z/7z.exe, the file SevenZipPath names on this machine.</summary>
    private static string SevenZipStandIn()
    {
        // Walks up from the test output folder until a stubs/7z/7z.exe is found, and throws when
        // even the root has none.
        for (DirectoryInfo d = new(AppDomain.CurrentDomain.BaseDirectory); d != null; d = d.Parent)
        {
            string path = Path.Combine(d.FullName, "stubs", "7z", "7z.exe");
            if (File.Exists(path)) return path;
        }
        throw new FileNotFoundException("stubs/7z/7z.exe");
    }

    /// <summary>Runs 7z through bash, with the password in the environment so that no quoting rule touches it.</summary>
    private static int Run7z(string arguments, string password)
    {
        // bash expands $PW itself, so the password never passes through any argument quoting.
        ProcessStartInfo psi = new("bash", $"-c '7z {arguments} \"-p$PW\"'") { UseShellExecute = false, RedirectStandardOutput = true };
        psi.EnvironmentVariables["PW"] = password;
        using Process p = Process.Start(psi);
        // The output is read before WaitForExit, so a full output pipe cannot block 7z.
        p.StandardOutput.ReadToEnd();
        p.WaitForExit();
        return p.ExitCode;
    }
}
