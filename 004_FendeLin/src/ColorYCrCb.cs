/*
 * Holds one color as three float components, Y, Cr and Cb; each setter throws ArgumentException
 * for values below 0 or at or above 256.
 */
namespace FendeLin;

#region ColorYCrCb

public struct ColorYCrCb
{
	//====================

	float y, cr, cb;

	#region プロパティ

	//-------------------
	// Y
	//-------------------
	public float Y
	{
		get
		{
			return y;
		}

		set
		{
			// The upper bound is exclusive, so 255.9 is accepted and 256 throws; a default struct
			// starts all three at 0 without passing these checks.
			if (value < 0 || value >= 256)
			{
				throw new ArgumentException("値は、0から255までの範囲でなければなりません。");
			}

			y = value;
		}
	}

	//-------------------
	// Cr
	//-------------------
	public float Cr
	{
		get
		{
			return cr;
		}

		set
		{
			if (value < 0 || value >= 256)
			{
				throw new ArgumentException("値は、0から255までの範囲でなければなりません。");
			}

			cr = value;
		}
	}

	//-------------------
	// Cb
	//-------------------
	public float Cb
	{
		get
		{
			return cb;
		}

		set
		{
			if (value < 0 || value >= 256)
			{
				throw new ArgumentException("値は、0から255までの範囲でなければなりません。");
			}

			cb = value;
		}
	}

	#endregion
}

#endregion
