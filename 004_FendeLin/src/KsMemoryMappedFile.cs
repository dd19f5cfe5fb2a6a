/*
 * Shares a fixed-length string between processes through a named memory-mapped file. One side
 * calls CreateNew and the other calls OpenExisting with the same name and capacity; after that,
 * Write and Read move a capacity-length char array at offset 0. Dispose releases the accessor
 * before the map.
 */
using System.IO.MemoryMappedFiles;

namespace FendeLin;

public class KsMemoryMappedFile : IDisposable
{
	//====================

	private MemoryMappedFile _memoryMappedFile = null;

	private MemoryMappedViewAccessor _memoryMappedViewAccessor = null;

	private int _capacity = 0;

	#region メソッド

	public void CreateNew(string mapName, int capacity)
	{
		//====================

		_capacity = capacity;

		//--------------------
		// メモリマップドファイルを作成
		//--------------------
		_memoryMappedFile = MemoryMappedFile.CreateNew(mapName, _capacity);

		//--------------------
		// アクセサーを作成
		//--------------------
		_memoryMappedViewAccessor = _memoryMappedFile.CreateViewAccessor();
	}

	/// <summary>
	/// Capacity is not checked against the existing map; it only sets the array length that Write
	/// and Read use.
	/// </summary>
	public void OpenExisting(string mapName, int capacity)
	{
		_capacity = capacity;

		//--------------------
		// メモリマップドファイルを取得
		//--------------------
		_memoryMappedFile = MemoryMappedFile.OpenExisting(mapName);

		//--------------------
		// アクセサーを作成
		//--------------------
		_memoryMappedViewAccessor = _memoryMappedFile.CreateViewAccessor();
	}

	public void Write(string value)
	{
		//--------------------
		// 文字配列へ変換
		//--------------------

		char[] chars = value.ToCharArray();

		// Resizing pads short strings with '\0' and cuts long ones: with capacity 5, "ab" becomes
		// a,b,\0,\0,\0, which clears what is left of a longer earlier value.
		Array.Resize(ref chars, _capacity);

		//--------------------
		// 共有メモリへ書込み
		//--------------------
		_memoryMappedViewAccessor.WriteArray(0, chars, 0, chars.Length);
	}

	/// <summary>
	/// The full buffer becomes the string, so trailing '\0' padding stays: "ab" written with
	/// capacity 5 reads back with length 5.
	/// </summary>
	public string Read()
	{
		//====================

		char[] buffer = new char[_capacity];

		//--------------------
		// 共有メモリから読込
		//--------------------
		_memoryMappedViewAccessor.ReadArray(0, buffer, 0, _capacity);

		//--------------------
		// 文字列へ変換
		//--------------------
		return new String(buffer);
	}

	// Implement IDisposable.
	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize(this);
	}

	protected virtual void Dispose(bool disposing)
	{
		//--------------------
		// リソースを解放する
		//--------------------
		if (disposing)
		{
			// Resources are released only on the disposing path; the finalizer's call with false
			// does nothing here.
			_memoryMappedViewAccessor?.Dispose();
			_memoryMappedFile?.Dispose();
		}
	}

	~KsMemoryMappedFile()
	{
		Dispose(false);
	}

	#endregion
}
