namespace FendeLin;

/// <summary>
/// net48 lacks System.Windows.Forms.HighDpiMode and Application.SetHighDpiMode.
/// </summary>
public enum HighDpiMode
{
	DpiUnaware
}

public static class ApplicationExtension
{
	extension(Application)
	{
		/// <summary>
		/// A net48 process without a DPI manifest already runs DPI-unaware, the only mode offered here.
		/// </summary>
		public static bool SetHighDpiMode(HighDpiMode highDpiMode)
		{
			return highDpiMode == HighDpiMode.DpiUnaware;
		}
	}
}
