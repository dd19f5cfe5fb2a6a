/*
 * Keeps name/value settings in a DataSet named Ks102, where each table has EnvName and Value
 * columns, and loads or saves it as UTF-8 XML. The constructor creates the Env01 table. SetEnv can
 * add both tables and rows, while GetEnv can add rows only to a table that already exists. ReadXml
 * and WriteXml first store any non-null argument in FilePath or FileName and then resolve the
 * target through FilePathName, which fills empty parts from the current directory and the entry
 * assembly's file name. GetEnv and SetEnv are protected, so settings are read and written through
 * derived classes.
 */
using System.Text;

namespace FendeLin;

//========================================
/// <summary>
/// ユーザー情報ファイル Ks102.base
/// </summary>
/// <remarks>
/// xml形式で出力
/// </remarks>
//========================================
public abstract class Ks102_base
{
	//---------------
	// データセット
	//---------------
	protected readonly System.Data.DataSet dataSet;

	#region プロパティ

	/// <summary>
	/// ファイルパス
	/// </summary>
	public string FilePath { get; set; }

	/// <summary>
	/// ファイル名
	/// </summary>
	public string FileName { get; set; }

	#endregion

	#region コンストラクタ

	//---------------
	// コンストラクタ
	//---------------
	public Ks102_base()
	{
		// データセット名を Ks102 とする
		dataSet = new System.Data.DataSet("Ks102");

		// データテーブルの作成
		dataSet.Tables.Add("Env01");

		var dt = dataSet.Tables["Env01"];
		// Columns added by name alone are typed as string, so every stored value is held as text.
		dt.Columns.Add("EnvName");
		dt.Columns.Add("Value");
	}

	#endregion

	#region メソッド

	//---------------
	/// <summary>
	/// Xml形式のファイルを読み込む
	/// </summary>
	/// <param name="filePath">ディレクトリ名</param>
	/// <param name="fileName">ファイル名</param>
	//---------------
	public void ReadXml(string filePath = null, string fileName = null)
	{
		if (filePath != null)
		{
			FilePath = filePath;
		}

		if (fileName != null)
		{
			FileName = fileName;
		}

		// The path is resolved after the optional overrides above, so a null argument keeps the
		// earlier setting; nothing clears the tables before the file is read into them.
		System.IO.StreamReader sr = new System.IO.StreamReader(FilePathName(), System.Text.Encoding.UTF8);

		dataSet.ReadXml(sr);

		sr.Close();
		sr.Dispose();
	}

	//---------------
	/// <summary>
	/// Xml形式のファイルに書き出す
	/// </summary>
	/// <param name="filePath">ディレクトリ名</param>
	/// <param name="fileName">ファイル名</param>
	//---------------
	public void WriteXml(string filePath = null, string fileName = null)
	{
		if (filePath != null)
		{
			FilePath = filePath;
		}

		if (fileName != null)
		{
			FileName = fileName;
		}

		// Passing false overwrites any existing file instead of appending to it.
		System.IO.StreamWriter sw = new System.IO.StreamWriter(FilePathName(), false, System.Text.Encoding.UTF8);

		dataSet.WriteXml(sw);

		sw.Close();
		sw.Dispose();
	}

	//---------------
	/// <summary>
	/// フルパスネームの取得
	/// </summary>
	/// <returns>フルパスネーム</returns>
	//---------------
	public string FilePathName()
	{
		StringBuilder FilePathNameBld = new StringBuilder();

		// Empty parts are filled in and stored back into the properties, so later reads and writes
		// reuse the same location.
		if (string.IsNullOrEmpty(FilePath))
		{
			FilePath = Environment.CurrentDirectory;
		}

		if (string.IsNullOrEmpty(FileName))
		{
			// For an entry assembly named Foo.exe this gives Foo_exe, and the full name ends as
			// Foo_exe_Ks102.xml.
			FileName = System.IO.Path.GetFileName(System.Reflection.Assembly.GetEntryAssembly().Location);
			FileName = FileName.Replace('.', '_');
		}

		FilePathNameBld.Clear();
		FilePathNameBld.Append(FilePath);
		// A separator is appended only when missing, so a folder given with or without a trailing
		// separator yields the same path.
		if (FilePath.EndsWith(System.IO.Path.DirectorySeparatorChar) == false)
		{
			FilePathNameBld.Append(System.IO.Path.DirectorySeparatorChar);
		}

		FilePathNameBld.Append(FileName);
		FilePathNameBld.Append("_Ks102.xml");

		return FilePathNameBld.ToString();
	}

	//---------------
	/// <summary>
	/// 設定情報を取得する
	/// </summary>
	/// <param name="tableName">テーブル名</param>
	/// <param name="envName">変数名</param>
	/// <param name="initialValue">初期値</param>
	/// <returns>Valueの値</returns>
	//---------------
	protected string GetEnv(string tableName, string envName, object initialValue = null)
	{
		System.Data.DataView dv;
		System.Data.DataTable dt;

		try
		{
			// An unknown table name makes the indexer return null, so the DefaultView access fails
			// and is rethrown as ArgumentException.
			dt = dataSet.Tables[tableName];
			dv = dt.DefaultView;
		}
		catch (Exception e)
		{
			throw new ArgumentException("tableName が、不正です。", e);
		}

		// Single quotes are doubled so the name matches literally inside the filter expression:
		// O'Neil becomes 'O''Neil'.
		dv.RowFilter = "EnvName = '" + envName?.Replace("'", "''") + "'";
		if (dv.Count == 0)
		{
			if (initialValue != null)
			{
				// The added row also satisfies the filter, so the dv[0] read below returns the
				// initial value just stored.
				var newRow = dt.NewRow();
				newRow["EnvName"] = envName;
				newRow["Value"] = initialValue;
				dt.Rows.Add(newRow);
			}
			else
			{
				dv.Dispose();
				dt.Dispose();
				throw new ArgumentException("envName が、不正です。", envName);
			}
		}

		// When duplicate names exist, only the first matching row is read; its value goes through
		// KsFunc.NVL with string.Empty as the fallback.
		return KsFunc.NVL<string>(dv[0]["Value"], string.Empty);
	}

	//---------------
	/// <summary>
	/// 設定情報をセットする
	/// </summary>
	/// <param name="value">値</param>
	/// <param name="tableName">テーブル名</param>
	/// <param name="envName">変数名</param>
	/// <param name="append">追加</param>
	//---------------
	protected void SetEnv(string value, string tableName, string envName, bool append = true)
	{
		System.Data.DataView dv;
		System.Data.DataTable dt;
		var tableExists = false;
		// Tables are looked up by name in a loop so that a missing table can be created when
		// append is true instead of failing.
		foreach (System.Data.DataTable table in dataSet.Tables)
		{
			if (table.TableName == tableName)
			{
				tableExists = true;
				break;
			}
		}

		if (!tableExists)
		{
			if (append == false)
			{
				throw new ArgumentException("tableName が、不正です。", tableName);
			}
			else
			{
				// データテーブルの作成
				dt = new System.Data.DataTable(tableName);
				dataSet.Tables.Add(dt);
				dt.Columns.Add("EnvName");
				dt.Columns.Add("Value");
			}
		}

		dt = dataSet.Tables[tableName];
		dv = dt.DefaultView;


		// Uses the same quote doubling as GetEnv, so both methods find the same row for a given
		// name.
		dv.RowFilter = "EnvName = '" + envName?.Replace("'", "''") + "'";
		if (dv.Count == 0)
		{
			if (append == false)
			{
				dv.Dispose();
				dt.Dispose();
				throw new ArgumentException("envName が、不正です。", envName);
			}
			else
			{
				var newRow = dt.NewRow();
				newRow["EnvName"] = envName;
				newRow["Value"] = value;
				dt.Rows.Add(newRow);
			}
		}
		else
		{
			// An existing entry is overwritten whatever append is; append only decides whether a
			// missing table or row may be created.
			dv[0]["Value"] = value;
		}
	}

	#endregion
}
