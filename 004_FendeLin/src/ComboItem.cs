/*
 * Pairs a display text with an integer value; the constructor sets both, and both stay writable
 * afterwards.
 */
namespace FendeLin;

public class ComboItem
{
	public string Text { get; set; }
	public int Data { get; set; }

	#region コンストラクタ

	//-------------------
	// コンストラクタ
	//-------------------
	public ComboItem(string text, int data)
	{
		Text = text;
		Data = data;
	}

	#endregion
}
