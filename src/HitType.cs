namespace Buttons
{
	/// <summary>
	/// Match shapes; values are sequential, with longer lines numbered above three and four item
	/// crosses and angles.
	/// </summary>
	public enum HitType
	{
		Nothing=0,
		ThreeInRow=1,	// Одна полоска из 3 шт.
		ThreeInColumn=2,// Одна полоска из 3 шт.
		FourInRow=3,	// Одна полоска из 4 шт.
		FourInColumn=4,	// Одна полоска из 4 шт.
		Cross3=5,
		Angle3=6,
		FiveInRow=7,	// Одна полоска из 5-ти шт. 
		FiveInColumn=8,	// Одна полоска из 5-ти шт.
		Bomb=9,
		SwapAll=10
	}
}
