/*
 * Tests KsUpdate's command-line parsing, the download of the update information file, and how
 * FormUpdate picks the file to install from that XML. ClassKsUpdate keeps its settings in static
 * members, so each test calls GetCommandArgs to set them before use. The tests run one at a time.
 * FormUpdate's private members are reached through reflection.
 */
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace FendeLin.KsUpdate.Tests;

public class KsUpdateTests
{
	static string NewDir()
	{
		var dir = Path.Combine(Path.GetTempPath(), "ksu_" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(dir);
		return dir;
	}

	[Fact]
	public void GetCommandArgs_ReadsModeFolderAndThirdArgument()
	{
		// The quotes around the folder and the URL are stripped; when the third argument is a URL,
		// InstalledAutomatically stays false.
		ClassKsUpdate.GetCommandArgs(["ExecDownloadInf", "\"/tmp/a\"", "\"http://127.0.0.1/u.xml\""]);
		Assert.Equal(("ExecDownloadInf", "/tmp/a", "http://127.0.0.1/u.xml", false),
			(ClassKsUpdate.Command, ClassKsUpdate.EnvPath, ClassKsUpdate.Url, ClassKsUpdate.InstalledAutomatically));
		// In ExecUpdate mode the third argument is a flag and Url becomes empty; lowercase "true"
		// sets the flag, while "True" does not.
		ClassKsUpdate.GetCommandArgs(["ExecUpdate", "/tmp/b", "true"]);
		Assert.Equal(("", true), (ClassKsUpdate.Url, ClassKsUpdate.InstalledAutomatically));
		ClassKsUpdate.GetCommandArgs(["ExecUpdate", "/tmp/b", "True"]);
		Assert.False(ClassKsUpdate.InstalledAutomatically);
		// With no arguments, Command and EnvPath become empty but Url keeps its earlier value.
		ClassKsUpdate.Url = "kept";
		ClassKsUpdate.GetCommandArgs([]);
		Assert.Equal(("", "", "kept"), (ClassKsUpdate.Command, ClassKsUpdate.EnvPath, ClassKsUpdate.Url));
	}

	[Fact]
	public void ExecDownloadInf_ReplacesUpdateInfWithDownload()
	{
		var dir = NewDir();
		File.WriteAllText(Path.Combine(dir, "update_inf.xml"), "old");
		// A free port is found by opening a TcpListener on port 0 and closing it again.
		var tcp = new TcpListener(IPAddress.Loopback, 0);
		tcp.Start();
		var port = ((IPEndPoint)tcp.LocalEndpoint).Port;
		tcp.Stop();
		using var http = new HttpListener();
		http.Prefixes.Add($"http://127.0.0.1:{port}/");
		http.Start();
		_ = Task.Run(() =>
		{
			var ctx = http.GetContext();
			var body = Encoding.UTF8.GetBytes("<root />");
			ctx.Response.OutputStream.Write(body, 0, body.Length);
			ctx.Response.Close();
		});
		ClassKsUpdate.GetCommandArgs(["ExecDownloadInf", dir, $"http://127.0.0.1:{port}/update_inf.xml"]);
		ClassKsUpdate.C_KsLog = new KsLog { LogPath = dir };
		// Run returns once FormDownloadInf closes after the download, so the file can be checked
		// right after.
		Application.Run(new FormDownloadInf());
		Assert.Equal("<root />", File.ReadAllText(ClassKsUpdate.UpdateInfPath));
	}

	[Fact]
	public void FormUpdate_PicksStarRowAndItsSize()
	{
		var dir = NewDir();
		// Only the row whose flg is "*" counts: its size becomes FileSize, and the file name at
		// the end of its URL joined to EnvPath becomes the save path.
		File.WriteAllText(Path.Combine(dir, "update_inf.xml"), "<root><update_inf><flg /><url>http://127.0.0.1/old.exe</url><size>1</size></update_inf>" +
			"<update_inf><flg>*</flg><version>2.0</version><url>http://127.0.0.1/d/new.exe</url><size>2048</size></update_inf></root>");
		ClassKsUpdate.GetCommandArgs(["ExecUpdate", dir, "true"]);
		using var form = new FormUpdate();
		const BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance;
		typeof(FormUpdate).GetMethod("GetUpdateFileName", flags).Invoke(form, null);
		object Field(string name) => typeof(FormUpdate).GetField(name, flags).GetValue(form);
		Assert.Equal("http://127.0.0.1/d/new.exe", Field("UpdateFileUrl"));
		Assert.Equal(2048L, Field("FileSize"));
		Assert.Equal(Path.Combine(dir, "new.exe"), Field("SavedUpdateFileFullName"));
	}
}
