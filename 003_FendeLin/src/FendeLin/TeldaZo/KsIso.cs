using System.Diagnostics;
using System.IO.Compression;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Text.RegularExpressions;
using IMAPI2FS;

namespace FendeLin.TeldaZo;

/// <summary>
/// Makes an ISO image, a ZIP or a 7-Zip archive of one folder. FormMain tells the results apart by
/// their leading text, so those texts must stay as they are.
/// </summary>
internal class KsIso
{
    private const int MmfCapacity = 256;

    /// <summary>Blocks read from the image stream per call.</summary>
    private const int BlocksPerRead = 256;

    /// <summary>MakeIsoFile2 writes the percentage here.</summary>
    internal KsMemoryMappedFile C_KsMmfUp;

    /// <summary>"Cancel" written here stops MakeIsoFile2.</summary>
    internal KsMemoryMappedFile C_KsMmfDown;

    /// <summary>Creates the Up and Down maps under a new name and returns that name.</summary>
    internal string CreateKsMmf()
    {
        string mapName = "TeldaZo_" + Guid.NewGuid().ToString("N");
        C_KsMmfUp = new KsMemoryMappedFile();
        C_KsMmfUp.CreateNew(mapName + "_Up", MmfCapacity);
        C_KsMmfDown = new KsMemoryMappedFile();
        C_KsMmfDown.CreateNew(mapName + "_Down", MmfCapacity);
        return mapName;
    }

    internal string MakeIsoFile(string destFile, string volumeName, string srcPath, IProgress<int> progress, CancellationToken cancellationToken)
    {
        return MakeIso(destFile, volumeName, srcPath, progress.Report, () => cancellationToken.IsCancellationRequested, "Canceled by the user");
    }

    /// <summary>
    /// Works on the calling thread; talks to the caller only through the maps named by CreateKsMmf.
    /// </summary>
    internal string MakeIsoFile2(string destFile, string volumeName, string srcPath, string mapName)
    {
        using KsMemoryMappedFile up = new(), down = new();
        up.OpenExisting(mapName + "_Up", MmfCapacity);
        down.OpenExisting(mapName + "_Down", MmfCapacity);
        return MakeIso(destFile, volumeName, srcPath, percent => up.Write(percent.ToString()), () => down.Read().StartsWith("Cancel"), "Canceled by user");
    }

    private static string MakeIso(string destFile, string volumeName, string srcPath, Action<int> report, Func<bool> isCanceled, string canceledText)
    {
        if (!Directory.Exists(srcPath))
        {
            return "Directory(File) does not exist: " + srcPath;
        }

        IntPtr pcbRead = Marshal.AllocHGlobal(sizeof(int));
        try
        {
            // The real component where Windows has it, the stand-in compiled into this program otherwise.
            var image = (MsftFileSystemImage)Microsoft.VisualBasic.Interaction.CreateObject("IMAPI2FS.MsftFileSystemImage");
            image.ChooseImageDefaultsForMediaType(IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DISK);
            image.FileSystemsToCreate = FsiFileSystems.FsiFileSystemISO9660 | FsiFileSystems.FsiFileSystemJoliet;
            image.VolumeName = volumeName;
            image.Root.AddTree(srcPath, false);

            IFileSystemImageResult result = image.CreateResultImage();
            var imageStream = (IStream)result.ImageStream;
            int blockSize = result.BlockSize;
            int totalBlocks = result.TotalBlocks;
            byte[] buffer = new byte[blockSize * BlocksPerRead];
            int lastPercent = -1;

            using (FileStream fs = new(destFile, FileMode.Create, FileAccess.Write))
            {
                for (int done = 0; done < totalBlocks;)
                {
                    if (isCanceled())
                    {
                        fs.Close();
                        File.Delete(destFile);
                        return canceledText;
                    }

                    int blocks = Math.Min(BlocksPerRead, totalBlocks - done);
                    imageStream.Read(buffer, blocks * blockSize, pcbRead);
                    int read = Marshal.ReadInt32(pcbRead);
                    if (read != blocks * blockSize)
                    {
                        return $"Failed because Marshal.ReadInt32(pcbRead) returned {read} instead of {blocks * blockSize}";
                    }

                    fs.Write(buffer, 0, read);
                    done += blocks;

                    int percent = (int)(done * 100L / totalBlocks);
                    if (percent != lastPercent)
                    {
                        report(lastPercent = percent);
                    }
                }
            }

            return "Complete";
        }
        catch (Exception ex)
        {
            return ErrorText(ex, destFile);
        }
        finally
        {
            Marshal.FreeHGlobal(pcbRead);
        }
    }

    internal string MakeZip(string destFile, string srcPath, IProgress<string> progress)
    {
        if (!Directory.Exists(srcPath) && !File.Exists(srcPath))
        {
            return "Directory(File) does not exist: " + srcPath;
        }

        try
        {
            progress.Report("Copying");
            File.Delete(destFile);
            if (Directory.Exists(srcPath))
            {
                ZipFile.CreateFromDirectory(srcPath, destFile);
            }
            else
            {
                using ZipArchive zip = ZipFile.Open(destFile, ZipArchiveMode.Create);
                zip.CreateEntryFromFile(srcPath, Path.GetFileName(srcPath));
            }

            return "Complete";
        }
        catch (Exception ex)
        {
            return ErrorText(ex, destFile);
        }
    }

    /// <summary>
    /// Runs the 7-Zip program at sevenZipPath; the archive type is dest's extension (zip or 7z).
    /// </summary>
    internal string MakeZip2(string destFile, string srcPath, string sevenZipPath, IProgress<string> progress, string password)
    {
        if (!Directory.Exists(srcPath) && !File.Exists(srcPath))
        {
            return "Directory(File) does not exist: " + srcPath;
        }

        try
        {
            progress.Report("Processing");
            File.Delete(destFile);

            string source = Directory.Exists(srcPath) ? Path.Combine(srcPath, "*") : srcPath;
            string arguments = $"a -t{Path.GetExtension(destFile).TrimStart('.')} \"{destFile}\" \"{source}\"";
            if (!string.IsNullOrEmpty(password))
            {
                // Mono splits arguments by shell rules, where a backslash escapes; Windows doubles only the
                // backslashes before a quote or the end. Key-file passwords may hold both characters.
                string escaped = Environment.OSVersion.Platform == PlatformID.Unix
                    ? password.Replace("\\", "\\\\").Replace("\"", "\\\"")
                    : Regex.Replace(password, @"(\\*)(""|$)", m => m.Groups[1].Value + m.Groups[1].Value + (m.Groups[2].Value == "\"" ? "\\\"" : ""));
                arguments += $" \"-p{escaped}\"";
            }

            ProcessStartInfo psi = new(sevenZipPath, arguments)
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
            };
            using Process process = Process.Start(psi);
            Task<string> error = process.StandardError.ReadToEndAsync();
            string output = process.StandardOutput.ReadToEnd();
            process.WaitForExit();

            return process.ExitCode == 0 ? "Complete" : $"7-Zip ended with {process.ExitCode}: {error.Result.Trim()} {output.Trim()}";
        }
        catch (Exception ex)
        {
            return ErrorText(ex, destFile);
        }
    }

    /// <summary>Mono words a sharing violation otherwise than Windows: give Windows' text.</summary>
    private static string ErrorText(Exception ex, string destFile)
    {
        if (ex is IOException && (ex.HResult & 0xFFFF) == 32)
        {
            return $"The process cannot access the file '{destFile}' because it is being used by another process.";
        }

        return ex.Message;
    }
}
