/*
 * Lists the physical media kinds passed to ChooseImageDefaultsForMediaType.
 */
using System.Runtime.InteropServices;

#pragma warning disable CS1591
namespace IMAPI2FS;

[TypeIdentifier("2c941fd0-975b-59be-a960-9a2a262853a5", "IMAPI2FS.IMAPI_MEDIA_PHYSICAL_TYPE")]
public enum IMAPI_MEDIA_PHYSICAL_TYPE
{
    /// <summary>
    /// Values are implicit, from 0 for UNKNOWN up to 19 for BDRE, so inserting or reordering
    /// members changes the numbers sent to COM. MAX repeats the value 19.
    /// </summary>
    IMAPI_MEDIA_TYPE_UNKNOWN,
    IMAPI_MEDIA_TYPE_CDROM,
    IMAPI_MEDIA_TYPE_CDR,
    IMAPI_MEDIA_TYPE_CDRW,
    IMAPI_MEDIA_TYPE_DVDROM,
    IMAPI_MEDIA_TYPE_DVDRAM,
    IMAPI_MEDIA_TYPE_DVDPLUSR,
    IMAPI_MEDIA_TYPE_DVDPLUSRW,
    IMAPI_MEDIA_TYPE_DVDPLUSR_DUALLAYER,
    IMAPI_MEDIA_TYPE_DVDDASHR,
    IMAPI_MEDIA_TYPE_DVDDASHRW,
    IMAPI_MEDIA_TYPE_DVDDASHR_DUALLAYER,
    IMAPI_MEDIA_TYPE_DISK,
    IMAPI_MEDIA_TYPE_DVDPLUSRW_DUALLAYER,
    IMAPI_MEDIA_TYPE_HDDVDROM,
    IMAPI_MEDIA_TYPE_HDDVDR,
    IMAPI_MEDIA_TYPE_HDDVDRAM,
    IMAPI_MEDIA_TYPE_BDROM,
    IMAPI_MEDIA_TYPE_BDR,
    IMAPI_MEDIA_TYPE_BDRE,
    IMAPI_MEDIA_TYPE_MAX = 19
}
