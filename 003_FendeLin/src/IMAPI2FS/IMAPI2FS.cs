/*
 * Declares only the parts of the IMAPI2 file-system-image COM interfaces needed to build a disc
 * image. The flow is: create MsftFileSystemImage, set VolumeName and FileSystemsToCreate, add a
 * folder with Root.AddTree, then call CreateResultImage and read ImageStream, TotalBlocks and
 * BlockSize. Calls go through vtable slots in declaration order, so the Reserved methods fill the
 * slots of undeclared members and must keep their count and position. TypeIdentifier marks these
 * interfaces as local equivalents of the COM types.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

#pragma warning disable CS1591
namespace IMAPI2FS;

[ComImport]
[Guid("2C941FD8-975B-59BE-A960-9A2A262853A5")]
[TypeIdentifier]
public interface IFileSystemImageResult
{
    /// <summary>
    /// One member between ImageStream and TotalBlocks is not declared, so a single Reserved slot
    /// stands in for it. DispIds matter only for late-bound calls, not for slot position.
    /// </summary>
    [DispId(1)]
    FsiStream ImageStream { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(1)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    // vtable 位置合わせ用 (1 スロット)
    void Reserved1_1();

    [DispId(3)]
    int TotalBlocks { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(3)] get; }

    [DispId(4)]
    int BlockSize { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(4)] get; }
}

[TypeIdentifier("2c941fd0-975b-59be-a960-9a2a262853a5", "IMAPI2FS.FsiFileSystems")]
public enum FsiFileSystems
{
    /// <summary>
    /// Each value is a single bit, so values combine by OR for FileSystemsToCreate; for example,
    /// ISO9660 | Joliet gives 3.
    /// </summary>
    FsiFileSystemNone = 0x0,
    FsiFileSystemISO9660 = 0x1,
    FsiFileSystemJoliet = 0x2,
    FsiFileSystemUDF = 0x4,
    FsiFileSystemUnknown = 0x40000000
}

[DefaultMember("Item")]
[ComImport]
[Guid("2C941FDC-975B-59BE-A960-9A2A262853A5")]
[TypeIdentifier]
public interface IFsiDirectoryItem : IFsiItem, System.Collections.IEnumerable
{
    // vtable 位置合わせ用 (18 スロット)
    void Reserved1_1();
    void Reserved1_2();
    void Reserved1_3();
    void Reserved1_4();
    void Reserved1_5();
    void Reserved1_6();
    void Reserved1_7();
    void Reserved1_8();
    void Reserved1_9();
    void Reserved1_10();
    void Reserved1_11();
    void Reserved1_12();
    void Reserved1_13();
    void Reserved1_14();
    void Reserved1_15();
    void Reserved1_16();
    void Reserved1_17();
    void Reserved1_18();

    /// <summary>
    /// When includeBaseDirectory is true, the source folder itself is placed under the root; when
    /// false, only its contents are added.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(32)]
    void AddTree([MarshalAs(UnmanagedType.BStr)][In] string sourceDirectory, [In] bool includeBaseDirectory);
}

[DefaultMember("Root")]
[ComImport]
[Guid("2C941FE1-975B-59BE-A960-9A2A262853A5")]
[TypeIdentifier]
public interface IFileSystemImage
{
    /// <summary>
    /// Root is DispId 0 and the DefaultMember, so a late-bound call on the image with no member
    /// name reaches it.
    /// </summary>
    [DispId(0)]
    IFsiDirectoryItem Root { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    // vtable 位置合わせ用 (6 スロット)
    void Reserved1_1();
    void Reserved1_2();
    void Reserved1_3();
    void Reserved1_4();
    void Reserved1_5();
    void Reserved1_6();

    [DispId(4)]
    string VolumeName { [MethodImpl(MethodImplOptions.InternalCall)][DispId(4)][return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall)] [DispId(4)] [param: MarshalAs(UnmanagedType.BStr)][param: In] set; }

    // vtable 位置合わせ用 (12 スロット)
    void Reserved2_1();
    void Reserved2_2();
    void Reserved2_3();
    void Reserved2_4();
    void Reserved2_5();
    void Reserved2_6();
    void Reserved2_7();
    void Reserved2_8();
    void Reserved2_9();
    void Reserved2_10();
    void Reserved2_11();
    void Reserved2_12();

    /// <summary>
    /// Accepts an OR of FsiFileSystems bits, such as 3 for ISO9660 plus Joliet.
    /// </summary>
    [DispId(13)]
    FsiFileSystems FileSystemsToCreate { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(13)] get; [MethodImpl(MethodImplOptions.InternalCall)] [DispId(13)] [param: In] set; }

    // vtable 位置合わせ用 (5 スロット)
    void Reserved3_1();
    void Reserved3_2();
    void Reserved3_3();
    void Reserved3_4();
    void Reserved3_5();

    /// <summary>
    /// The media type value comes from IMAPI_MEDIA_PHYSICAL_TYPE, whose integer values are fixed by
    /// the order of its members.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(33)]
    void ChooseImageDefaultsForMediaType([In] IMAPI_MEDIA_PHYSICAL_TYPE value);

    // vtable 位置合わせ用 (3 スロット)
    void Reserved4_1();
    void Reserved4_2();
    void Reserved4_3();

    /// <summary>
    /// Declared last even though its DispId is 15, because vtable position follows declaration
    /// order. Its result supplies the image stream and the block counts.
    /// </summary>
    [return: MarshalAs(UnmanagedType.Interface)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(15)]
    IFileSystemImageResult CreateResultImage();
}

/// <summary>
/// Nothing of the item itself is called; IFsiDirectoryItem's reserved slots cover its members.
/// </summary>
[ComImport]
[Guid("2C941FD9-975B-59BE-A960-9A2A262853A5")]
[TypeIdentifier]
public interface IFsiItem
{
}

/// <summary>
/// The image data; read it through System.Runtime.InteropServices.ComTypes.IStream.
/// </summary>
[ComImport]
[Guid("0000000C-0000-0000-C000-000000000046")]
[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
[TypeIdentifier]
public interface FsiStream
{
}

/// <summary>
/// Created by the ProgId "IMAPI2FS.MsftFileSystemImage"; its identity is that of IFileSystemImage.
/// </summary>
[ComImport]
[Guid("2C941FE1-975B-59BE-A960-9A2A262853A5")]
[CoClass(typeof(object))]
[TypeIdentifier]
public interface MsftFileSystemImage : IFileSystemImage
{
}
