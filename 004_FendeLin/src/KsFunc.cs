/*
 * Shared static helpers for TeldaZo. They convert values, bytes and strings, and convert colours
 * between RGB and YCrCb. They also read the Windows theme setting, work on files and folders, and
 * identify the running program. Only IsDoubleStart keeps state: DoubleStartLock holds a locked
 * file for the rest of the process. KsRandom draws random numbers in a range from a cryptographic
 * generator.
 */
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using Microsoft.Win32;

namespace FendeLin;

//****************************************
/// <summary>
/// 共通関数
/// </summary>
//****************************************
public static class KsFunc
{
	#region 変換

	/// <summary>
	/// null と DBNull は whenNull、それ以外は T へ変換する ("123" を long にするなど)。
	/// </summary>
	public static T NVL<T>(object value, T whenNull)
	{
		if (value == null || value is DBNull)
		{
			return whenNull;
		}

		// A value already of type T is returned as it is, without conversion.
		if (value is T t)
		{
			return t;
		}

		// Invariant culture makes "1.5" parse the same in every locale. For example,
		// NVL<long>("123", 0) gives 123. A value that cannot be converted throws.
		return (T)Convert.ChangeType(value, typeof(T), CultureInfo.InvariantCulture);
	}

	public static string WithOutQuote(string value, char quote)
	{
		// Removes the quote character anywhere in the string, not only at its ends.
		return value.Replace(quote.ToString(), string.Empty);
	}

	/// <summary>UTF-8、BOM なし。</summary>
	public static byte[] ToBytes(string value)
	{
		return Encoding.UTF8.GetBytes(value);
	}

	/// <summary>null は空文字。</summary>
	public static string FromBytes(byte[] bytes)
	{
		return bytes == null ? string.Empty : Encoding.UTF8.GetString(bytes);
	}

	public static byte[] SubBytes(byte[] bytes, int start, int length)
	{
		var retBytes = new byte[length];
		// Throws when start plus length goes past the end of bytes.
		Array.Copy(bytes, start, retBytes, 0, length);
		return retBytes;
	}

	public static byte[] ConcatBytes(byte[] bytes1, byte[] bytes2)
	{
		var retBytes = new byte[bytes1.Length + bytes2.Length];
		bytes1.CopyTo(retBytes, 0);
		bytes2.CopyTo(retBytes, bytes1.Length);
		return retBytes;
	}

	/// <summary>
	/// separator で分割する。quote が空でなければ各要素の前後から取り除き、keepEmpty が false なら空の要素を除く。
	/// </summary>
	public static string[] GetElement(string value, char separator, string quote, bool keepEmpty)
	{
		var elements = value.Split(separator);
		if (!string.IsNullOrEmpty(quote))
		{
			// The length check keeps a lone quote from counting as both start and end. For
			// example, "\"a\",b" with quote "\"" gives a and b.
			elements = Array.ConvertAll(elements, s => s.StartsWith(quote) && s.EndsWith(quote) && s.Length >= 2 * quote.Length ? s.Substring(quote.Length, s.Length - 2 * quote.Length) : s);
		}

		// With keepEmpty false, "a,,b" gives only a and b.
		return keepEmpty ? elements : Array.FindAll(elements, s => s.Length > 0);
	}

	/// <summary>最後の separator より後ろ。separator が無ければ value のまま。</summary>
	public static string GetLastElement(string value, string separator)
	{
		int i = value.LastIndexOf(separator, StringComparison.Ordinal);
		// For example, GetLastElement("a/b/c", "/") gives "c".
		return i < 0 ? value : value.Substring(i + separator.Length);
	}

	/// <summary>"yyyyMMddHHmmss" 形式の文字列から日時を得る。</summary>
	public static DateTime StringFromDateTime(string value)
	{
		return DateTime.ParseExact(value, "yyyyMMddHHmmss", CultureInfo.InvariantCulture);
	}

	public static DateTime TheLastDayOfLastMonth(DateTime value)
	{
		// Going back one day from the first of the month also handles January and leap years.
		return new DateTime(value.Year, value.Month, 1).AddDays(-1);
	}

	#endregion

	#region 色

	/// <summary>JPEG (ITU-R BT.601) の式。各値は 0 以上 256 未満に収まる。</summary>
	public static ColorYCrCb YCrCbFromColor(Color color)
	{
		return new ColorYCrCb
		{
			Y = 0.299f * color.R + 0.587f * color.G + 0.114f * color.B,
			Cr = 128f + 0.5f * color.R - 0.418688f * color.G - 0.081312f * color.B,
			Cb = 128f - 0.168736f * color.R - 0.331264f * color.G + 0.5f * color.B
		};
	}

	public static Color ColorFromColorYCrCb(ColorYCrCb ycrcb)
	{
		// Clamps to 0 to 255 before rounding, since a converted value can fall outside that range.
		static int ToByte(float v) => (int)Math.Round(Math.Min(255f, Math.Max(0f, v)));

		return Color.FromArgb(
			ToByte(ycrcb.Y + 1.402f * (ycrcb.Cr - 128f)),
			ToByte(ycrcb.Y - 0.344136f * (ycrcb.Cb - 128f) - 0.714136f * (ycrcb.Cr - 128f)),
			ToByte(ycrcb.Y + 1.772f * (ycrcb.Cb - 128f)));
	}

	//ライトテーマとダークテーマを使用しているかどうか
	//0=Dark=Good, 1=Light
	public static int GetAppsUseLightTheme()
	{
		int v;
		// DirectorySeparatorChar is a backslash on Windows, which is the registry path
		// separator.
		string regSubKey =
			$@"Software{Path.DirectorySeparatorChar}Microsoft{Path.DirectorySeparatorChar}Windows{Path.DirectorySeparatorChar}CurrentVersion{Path.DirectorySeparatorChar}Themes{Path.DirectorySeparatorChar}Personalize";
		string name = @"AppsUseLightTheme";

		try
		{
			RegistryKey? rKey;
			// Returns null when the key does not exist.
			rKey = Registry.CurrentUser.OpenSubKey(regSubKey);

#pragma warning disable CS8600 // Null リテラルまたは Null の可能性のある値を Null 非許容型に変換しています。
			// A missing key (rKey is null) and a missing value (unboxing null) both throw
			// NullReferenceException, which gives -1.
			v = (int)rKey.GetValue(name);
#pragma warning restore CS8600 // Null リテラルまたは Null の可能性のある値を Null 非許容型に変換しています。
			rKey.Close();
		}
		catch (System.NullReferenceException)
		{
			return -1;
		}
		return v;
	}

	#endregion

	#region ファイル・フォルダ

	public static string AddDirectorySeparatorChar(string path)
	{
		return path.EndsWith(Path.DirectorySeparatorChar) ? path : path + Path.DirectorySeparatorChar;
	}

	public static string RemoveDirectorySeparatorChar(string path)
	{
		// Null and empty are returned unchanged, and only one trailing separator is removed.
		return !string.IsNullOrEmpty(path) && path.EndsWith(Path.DirectorySeparatorChar) ? path.Substring(0, path.Length - 1) : path;
	}

	/// <summary>存在すれば "name (2).ext", "name (3).ext" ... のうち未使用の名前。</summary>
	public static string CreateNewFileName(string fileFullName)
	{
		string newName = fileFullName;
		// Existing folders count as taken too. The name is always built from the original, so
		// "a.txt" becomes "a (2).txt", then "a (3).txt", never "a (2) (3).txt".
		for (int i = 2; File.Exists(newName) || Directory.Exists(newName); i++)
		{
			newName = Path.Combine(Path.GetDirectoryName(fileFullName), $"{Path.GetFileNameWithoutExtension(fileFullName)} ({i}){Path.GetExtension(fileFullName)}");
		}

		return newName;
	}

	public static string MakeTempFolder()
	{
		string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
		Directory.CreateDirectory(path);
		return path;
	}

	/// <summary>フォルダをその中のファイルごと削除する。recursive が true ならサブフォルダも。</summary>
	public static void DeleteDirectoryWithFile(string path, bool recursive)
	{
		foreach (var f in Directory.GetFiles(path, "*", recursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly))
		{
			// Attributes are cleared first, so read-only files can be deleted too.
			File.SetAttributes(f, FileAttributes.Normal);
			File.Delete(f);
		}

		Directory.Delete(path, recursive);
	}

	/// <summary>マウントされているディスクイメージ (CD/DVD ドライブ) をすべて取り出す。</summary>
	public static void EjectAllDiskImage()
	{
		foreach (var drive in DriveInfo.GetDrives())
		{
			// Only CD/DVD drives that are ready are ejected.
			if (drive.DriveType != DriveType.CDRom || !drive.IsReady)
			{
				continue;
			}

			if (Environment.OSVersion.Platform == PlatformID.Unix)
			{
				// Each eject runs to its end before the next drive is tried.
				Process.Start("eject", $"\"{drive.Name}\"")?.WaitForExit();
			}
			else
			{
				// シェルの「取り出し」
				var shell = Activator.CreateInstance(Type.GetTypeFromProgID("Shell.Application"));
				var folder = shell.GetType().InvokeMember("NameSpace", BindingFlags.InvokeMethod, null, shell, new object[] { 17 });
				var item = folder.GetType().InvokeMember("ParseName", BindingFlags.InvokeMethod, null, folder, new object[] { drive.Name });
				// If ParseName finds no item for the drive, the verb is skipped.
				item?.GetType().InvokeMember("InvokeVerb", BindingFlags.InvokeMethod, null, item, new object[] { "Eject" });
			}
		}
	}

	#endregion

	#region アプリケーション

	public static string ThisAppName()
	{
		// Falls back to the process name when there is no entry assembly.
		return Assembly.GetEntryAssembly()?.GetName().Name ?? Process.GetCurrentProcess().ProcessName;
	}

	public static string ThisAssemblyVersion()
	{
		return (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).GetName().Version.ToString();
	}

	/// <summary>
	/// 二重起動の判定。名前付き Mutex は Mono ではプロセスをまたがないため、一時フォルダのファイルの
	/// ロック (プロセスが終わるまで保持) で判定する。
	/// </summary>
	private static FileStream? DoubleStartLock;

	public static bool IsDoubleStart()
	{
		try
		{
			// ??= reuses one stream for the whole process. Lock(0, 1) throws IOException while
			// another process holds the first byte, and that means a second start.
			DoubleStartLock ??= new FileStream(Path.Combine(Path.GetTempPath(), ThisAppName() + ".lock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);
			DoubleStartLock.Lock(0, 1);
			return false;
		}
		catch (IOException)
		{
			return true;
		}
	}

	/// <summary>既定のブラウザで開く。Mono (Unix) では UseShellExecute で URL を開けないため xdg-open を起動する。</summary>
	public static void WebBrowsing(string url)
	{
		if (Environment.OSVersion.Platform == PlatformID.Unix)
		{
			Process.Start("xdg-open", $"\"{url}\"");
		}
		else
		{
			Process.Start(new ProcessStartInfo(url) { UseShellExecute = true });
		}
	}

	/// <summary>実行中のランタイムのバージョンと比べる。古ければ 1 未満 (-1)。</summary>
	public static int CompareDotNetCoreLatestVersion(int major, int minor, int revision)
	{
		// The built Version has no fourth part, so a runtime whose first three parts equal the
		// arguments still compares greater, not equal.
		return Environment.Version.CompareTo(new Version(major, minor, revision));
	}

	#endregion

	//****************************************
	/// <summary>
	/// 暗号論的乱数。Next() は min 以上 max 未満。
	/// </summary>
	//****************************************
	public class KsRandom
	{
		private readonly int min;
		private readonly int max;
		/// <summary>
		/// One generator serves every call on this instance.
		/// </summary>
		private readonly RandomNumberGenerator rng = RandomNumberGenerator.Create();

		public KsRandom(int min, int max)
		{
			this.min = min;
			this.max = max;
		}

		public int Next()
		{
			var b = new byte[4];
			rng.GetBytes(b);
			// With min 1 and max 7, the remainder falls in 0 to 5, so the result is 1 to 6. Equal
			// min and max divide by zero.
			return min + (int)(BitConverter.ToUInt32(b, 0) % (uint)(max - min));
		}
	}
}
