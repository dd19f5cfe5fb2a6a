// Stand-in for Windows' Image Mastering API file-system image (IMAPI2FS.MsftFileSystemImage), built on DiscUtils.Iso9660; only the members TeldaZo's KsIso calls.
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using DiscUtils.Iso9660;

#pragma warning disable CS1591
namespace IMAPI2FS;

/// <summary>Found by Microsoft.VisualBasic's CreateObject through its ProgId where the real component is absent.</summary>
[ProgId("IMAPI2FS.MsftFileSystemImage")]
public class MsftFileSystemImageStandIn : ReservedSlots, MsftFileSystemImage
{
    private readonly CDBuilder _builder = new();
    private readonly DirectoryItem _root;

    public MsftFileSystemImageStandIn()
    {
        _root = new DirectoryItem(_builder);
    }

    public IFsiDirectoryItem Root => _root;

    public string VolumeName
    {
        get => _builder.VolumeIdentifier;
        set => _builder.VolumeIdentifier = value;
    }

    /// <summary>UDF is not made; ISO9660 always is, Joliet when asked for.</summary>
    public FsiFileSystems FileSystemsToCreate
    {
        get => FsiFileSystems.FsiFileSystemISO9660 | (_builder.UseJoliet ? FsiFileSystems.FsiFileSystemJoliet : 0);
        // ISO9660 is always reported and UDF is never made, unlike the Windows component, which
        // can also create UDF images.
        set => _builder.UseJoliet = (value & FsiFileSystems.FsiFileSystemJoliet) != 0;
    }

    /// <summary>
    /// The media type is ignored and only Joliet is turned on, whereas the Windows component picks
    /// its defaults, such as the file systems, from the media type.
    /// </summary>
    public void ChooseImageDefaultsForMediaType(IMAPI_MEDIA_PHYSICAL_TYPE value)
    {
        _builder.UseJoliet = true;
    }

    public IFileSystemImageResult CreateResultImage() => new ImageResult(_builder.Build());

    private sealed class DirectoryItem(CDBuilder builder) : ReservedSlots, IFsiDirectoryItem
    {
        /// <summary>CDBuilder names paths with '\'.</summary>
        public void AddTree(string sourceDirectory, bool includeBaseDirectory)
        {
            if (!Directory.Exists(sourceDirectory)) throw new DirectoryNotFoundException(sourceDirectory);
            Add(sourceDirectory, includeBaseDirectory ? Path.GetFileName(sourceDirectory.TrimEnd('\\', '/')) + "\\" : "");
        }

        private void Add(string dir, string prefix)
        {
            if (prefix.Length > 0) builder.AddDirectory(prefix.TrimEnd('\\'));
            foreach (string file in Directory.GetFiles(dir)) builder.AddFile(prefix + Path.GetFileName(file), file);
            foreach (string sub in Directory.GetDirectories(dir)) Add(sub, prefix + Path.GetFileName(sub) + "\\");
        }

        /// <summary>
        /// Enumeration throws here, unlike the Windows directory item, which lists its children.
        /// </summary>
        public IEnumerator GetEnumerator() => throw new NotSupportedException();
    }

    private sealed class ImageResult(Stream image) : ReservedSlots, IFileSystemImageResult
    {
        public FsiStream ImageStream { get; } = new ImageStreamReader(image);
        public int BlockSize => 2048;
        public int TotalBlocks => (int)((image.Length + BlockSize - 1) / BlockSize);
    }

    /// <summary>Reads the built image; every other IStream member is unsupported.</summary>
    private sealed class ImageStreamReader(Stream image) : FsiStream, IStream
    {
        public void Read(byte[] pv, int cb, IntPtr pcbRead)
        {
            int total = 0, n;
            while (total < cb && (n = image.Read(pv, total, cb - total)) > 0) total += n;
            if (pcbRead != IntPtr.Zero) Marshal.WriteInt32(pcbRead, total);
        }

        public void Write(byte[] pv, int cb, IntPtr pcbWritten) => throw new NotSupportedException();
        /// <summary>
        /// Seek, Stat and the other IStream members throw here, so only sequential reads work,
        /// unlike the Windows image stream.
        /// </summary>
        public void Seek(long dlibMove, int dwOrigin, IntPtr plibNewPosition) => throw new NotSupportedException();
        public void SetSize(long libNewSize) => throw new NotSupportedException();
        public void CopyTo(IStream pstm, long cb, IntPtr pcbRead, IntPtr pcbWritten) => throw new NotSupportedException();
        public void Commit(int grfCommitFlags) => throw new NotSupportedException();
        public void Revert() => throw new NotSupportedException();
        public void LockRegion(long libOffset, long cb, int dwLockType) => throw new NotSupportedException();
        public void UnlockRegion(long libOffset, long cb, int dwLockType) => throw new NotSupportedException();
        public void Stat(out System.Runtime.InteropServices.ComTypes.STATSTG pstatstg, int grfStatFlag) => throw new NotSupportedException();
        public void Clone(out IStream ppstm) => throw new NotSupportedException();
    }
}

/// <summary>The interfaces' vtable padding slots; never called.</summary>
public abstract class ReservedSlots
{
    public void Reserved1_1() { } public void Reserved1_2() { } public void Reserved1_3() { } public void Reserved1_4() { }
    public void Reserved1_5() { } public void Reserved1_6() { } public void Reserved1_7() { } public void Reserved1_8() { }
    public void Reserved1_9() { } public void Reserved1_10() { } public void Reserved1_11() { } public void Reserved1_12() { }
    public void Reserved1_13() { } public void Reserved1_14() { } public void Reserved1_15() { } public void Reserved1_16() { }
    public void Reserved1_17() { } public void Reserved1_18() { }
    public void Reserved2_1() { } public void Reserved2_2() { } public void Reserved2_3() { } public void Reserved2_4() { }
    public void Reserved2_5() { } public void Reserved2_6() { } public void Reserved2_7() { } public void Reserved2_8() { }
    public void Reserved2_9() { } public void Reserved2_10() { } public void Reserved2_11() { } public void Reserved2_12() { }
    public void Reserved3_1() { } public void Reserved3_2() { } public void Reserved3_3() { } public void Reserved3_4() { }
    public void Reserved3_5() { }
    public void Reserved4_1() { } public void Reserved4_2() { } public void Reserved4_3() { }
}
