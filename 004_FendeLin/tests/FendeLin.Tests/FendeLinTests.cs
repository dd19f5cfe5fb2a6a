/*
 * Exercises the FendeLin library end to end: a monthly log file, an XML settings round trip,
 * conversion helpers, the message-box and self-closing notice forms, an HTTP download with
 * progress, failure and cancel, and a named shared memory block read from two threads. Each test
 * works in its own temp folder from NewDir. The downloads are served by a one-request HttpListener
 * on a free loopback port. The assembly attribute makes the tests run one at a time.
 */
using System.Net;
using System.Net.Sockets;
using System.Text;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace FendeLin.Tests;

public class FendeLinTests
{
	/// <summary>
	/// Gives a new, empty folder under the temp path, named with a dashless GUID, so no two tests
	/// share files; the folders are not removed afterwards.
	/// </summary>
	static string NewDir()
	{
		var dir = Path.Combine(Path.GetTempPath(), "fl_" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(dir);
		return dir;
	}

	[Fact]
	public void KsLog_WritesMonthlyFileWithEntries()
	{
		var log = new KsLog { LogPath = NewDir() + Path.DirectorySeparatorChar, LogFileName = "App_exe" };
		log.WriteLog("Title1", "Message1");
		log.WriteLog("Failed", new InvalidOperationException("Boom"));
		// The log is expected at LogPath plus LogFileName, an underscore, the current year and
		// month as yyyyMM, and .log.
		var file = Path.Combine(log.LogPath, $"App_exe_{DateTime.Now:yyyyMM}.log");
		var text = File.ReadAllText(file);
		// Each entry puts the title between semicolons, then a new line and the message; for an
		// exception, its Message text follows the title line.
		Assert.Contains(";Title1;" + Environment.NewLine + "Message1;", text);
		Assert.Contains(";Failed;" + Environment.NewLine + "Boom", text);
	}

	/// <summary>
	/// Exposes the protected GetEnv and SetEnv of Ks102_base; SetEnv takes the value first, then
	/// the table and the name.
	/// </summary>
	class Ks102 : Ks102_base
	{
		public string Get(string table, string name) => GetEnv(table, name);
		public void Set(string table, string name, string value) => SetEnv(value, table, name);
	}

	[Fact]
	public void Ks102_SettingsSurviveWriteAndReadXml()
	{
		var dir = NewDir();
		var a = new Ks102();
		// The name holds an apostrophe and the value a backslash and angle brackets, so the round
		// trip shows that XML escaping is undone on read.
		a.Set("Env01", "it's", "C:\\x <y>");
		a.WriteXml(dir, "App");
		Assert.True(File.Exists(Path.Combine(dir, "App_Ks102.xml")));
		var b = new Ks102();
		// WriteXml got the folder without a trailing separator and ReadXml gets one; both must
		// resolve to App_Ks102.xml.
		b.ReadXml(dir + Path.DirectorySeparatorChar, "App");
		Assert.Equal("C:\\x <y>", b.Get("Env01", "it's"));
	}

	[Fact]
	public void KsFunc_Conversions()
	{
		// The numeric string is parsed into the long default's type, while DBNull gives the
		// default itself.
		Assert.Equal(1234L, KsFunc.NVL((object)"1234", 0L));
		Assert.Equal(7L, KsFunc.NVL(DBNull.Value, 7L));
		// Empty fields are kept, including the trailing one, so three tabs give four elements.
		Assert.Equal(new[] { "a", "", "c", "" }, KsFunc.GetElement("a\t\tc\t", '\t', "", true));
		// The input is a 14-digit yyyyMMddHHmmss string; a leap day checks that the date is really
		// parsed.
		Assert.Equal(new DateTime(2024, 2, 29, 13, 5, 9), KsFunc.StringFromDateTime("20240229130509"));
		// The slice starting at byte 1 must end exactly after the bytes of 日, so this checks the
		// encoding and SubBytes' bounds together.
		var bytes = KsFunc.ConcatBytes(KsFunc.ToBytes("ab"), KsFunc.ToBytes("日本"));
		Assert.Equal("b日", KsFunc.FromBytes(KsFunc.SubBytes(bytes, 1, 4)));
		Assert.Equal("", KsFunc.FromBytes(null));
		// Primary colours, white, black and one mixed colour must come back from YCrCb with the
		// same ARGB value, so rounding in either direction cannot drift by a step.
		foreach (var c in new[] { Color.Red, Color.Lime, Color.Blue, Color.White, Color.Black, Color.FromArgb(12, 200, 99) })
		{
			var ycc = KsFunc.YCrCbFromColor(c);
			Assert.Equal(c.ToArgb(), KsFunc.ColorFromColorYCrCb(ycc).ToArgb());
		}
	}

	[Fact]
	public void MsgBox_ReturnsClickedButton_FormInfClosesItself()
	{
		// Click starts a WinForms timer before the modal dialog opens; its ticks run inside the
		// dialog's message loop, find the open FormMsgBox and press the visible button with the
		// given caption.
		DialogResult Click(string caption)
		{
			var timer = new System.Windows.Forms.Timer { Interval = 200 };
			timer.Tick += (s, e) =>
			{
				var f = Application.OpenForms.OfType<FormMsgBox>().FirstOrDefault();
				var b = f?.Controls.OfType<Panel>().Single().Controls.OfType<Button>().Single(x => x.Visible && x.Text == caption);
				// Until the dialog is open, f and so b are null, and the timer tries again 200 ms
				// later.
				if (b == null) return;
				// Stopped before clicking so that a later tick cannot press a button in the next
				// dialog.
				timer.Stop();
				b.PerformClick();
			};
			timer.Start();
			return MsgBox.ShowDialog("Overwrite?", "Title", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
		}
		Assert.Equal(DialogResult.No, Click("No"));
		Assert.Equal(DialogResult.Yes, Click("Yes"));

		// Show returns at once with a visible form that disposes itself after 300 ms; the loop
		// pumps messages so its timer can fire, for up to 10 s.
		var inf = FormInf.Show("Done", MessageBoxIcon.Information, 300);
		Assert.True(inf.Visible);
		var until = DateTime.Now.AddSeconds(10);
		while (!inf.IsDisposed && DateTime.Now < until) { Application.DoEvents(); Thread.Sleep(20); }
		Assert.True(inf.IsDisposed);

		// A modal notice that closes itself leaves its owner usable.
		using var owner = new Form();
		owner.Show();
		// Blocks until the notice closes itself after 200 ms; the owner must be enabled again
		// afterwards.
		FormInf.ShowDialog(owner, "Done", MessageBoxIcon.Information, 200);
		Assert.True(owner.Enabled);
	}

	/// <summary>
	/// Finds a free port by opening a TcpListener on port 0 and closing it, then answers exactly
	/// one request on a background task; the returned URL names file.bin on that port.
	/// </summary>
	static (HttpListener, string) Serve(Action<HttpListenerResponse> respond)
	{
		var l = new TcpListener(IPAddress.Loopback, 0);
		l.Start();
		var url = $"http://127.0.0.1:{((IPEndPoint)l.LocalEndpoint).Port}/";
		l.Stop();
		var http = new HttpListener();
		http.Prefixes.Add(url);
		http.Start();
		Task.Run(() => respond(http.GetContext().Response));
		return (http, url + "file.bin");
	}

	[Fact]
	public void KsDownloadUrlAsync_DownloadsWithProgressAndFinished()
	{
		// 30 × 1024 bytes, so the last progress value of 30 shows that FileLength counts units of
		// 1024 bytes.
		var data = Encoding.ASCII.GetBytes(new string('x', 30 * 1024));
		var (http, url) = Serve(r => { r.ContentLength64 = data.Length; r.OutputStream.Write(data, 0, data.Length); r.Close(); });
		var dl = new KsDownloadUrlAsync { Url = url, SaveFileName = Path.Combine(NewDir(), "file.bin") };
		var progress = new List<long>();
		bool? complete = null;
		var done = new ManualResetEventSlim();
		dl.CopyProgressInfo.DownloadProgressEvent += (s, e) => progress.Add(e.FileLength);
		dl.CopyProgressInfo.DownloadFinishedEvent += (s, e) => { complete = e.Complete; done.Set(); };
		dl.DownloadFileAsync();
		Assert.True(done.Wait(20000));
		http.Close();
		Assert.True(complete);
		Assert.Equal(data, File.ReadAllBytes(dl.SaveFileName));
		Assert.Equal(30L, progress.Last());

		// A not-found answer is a failed download: its error page is not saved as the file.
		(http, url) = Serve(r => { r.StatusCode = 404; r.OutputStream.Write(data, 0, 100); r.Close(); });
		dl.Url = url;
		// The event is reset so that the wait sees the second download finish; complete still
		// holds true from the first until the handler overwrites it.
		done.Reset();
		dl.DownloadFileAsync();
		Assert.True(done.Wait(20000));
		http.Close();
		Assert.False(complete);
		Assert.False(File.Exists(dl.SaveFileName));
	}

	[Fact]
	public void KsDownloadUrlAsync_CancelRemovesPartialFile()
	{
		// hold stops the server after the first 20 KiB of a declared 100 KiB until Cancel has been
		// called, so the download is still open when it is cancelled.
		var hold = new ManualResetEventSlim();
		var (http, url) = Serve(r =>
		{
			r.ContentLength64 = 100 * 1024;
			r.OutputStream.Write(new byte[20 * 1024], 0, 20 * 1024);
			hold.Wait(20000);
			r.OutputStream.Write(new byte[1024], 0, 1024);
			Thread.Sleep(20000);
		});
		var dl = new KsDownloadUrlAsync { Url = url, SaveFileName = Path.Combine(NewDir(), "file.bin") };
		bool? complete = null;
		var done = new ManualResetEventSlim();
		dl.CopyProgressInfo.DownloadFinishedEvent += (s, e) => { complete = e.Complete; done.Set(); };
		dl.DownloadFileAsync();
		var until = DateTime.Now.AddSeconds(10);
		while (!(File.Exists(dl.SaveFileName) && new FileInfo(dl.SaveFileName).Length > 0) && DateTime.Now < until) Thread.Sleep(20);
		Assert.True(File.Exists(dl.SaveFileName));
		dl.Cancel();
		hold.Set();
		Assert.True(done.Wait(20000));
		// Abort drops the response that the handler is still holding open while it sleeps.
		http.Abort();
		Assert.False(complete);
		Assert.False(File.Exists(dl.SaveFileName));
	}

	[Fact]
	public void KsMemoryMappedFile_PassesTextBetweenThreads()
	{
		var name = "fl_" + Guid.NewGuid().ToString("N");
		using var up = new KsMemoryMappedFile();
		// Both sides map the same 16-byte block by name: the creator writes first, then a second
		// thread opens it, reads it and writes back.
		up.CreateNew(name, 16);
		up.Write("42");
		string read = null;
		var t = new Thread(() =>
		{
			using var down = new KsMemoryMappedFile();
			down.OpenExisting(name, 16);
			read = down.Read();
			down.Write("Cancel");
		});
		t.Start();
		t.Join();
		// Read returns the whole block, so the unused tail comes back as NUL characters and is
		// trimmed; "Cancel" overwrites "42" from the start.
		Assert.Equal("42", read.TrimEnd('\0'));
		Assert.Equal("Cancel", up.Read().TrimEnd('\0'));
	}
}
