/*
 * Describes one coloured button on the board: its bitmap, its x and y position, its value and
 * whether it is selected. Each is kept in a field and reached through a plain get/set property
 * with no checks.
 */
using System.Drawing;

namespace Buttons
{
	public class ButtonItem
	{
		/// <summary>
		/// Button colours; a button's value indexes the bitmap table directly.
		/// </summary>
		public enum Buttons
		{
			/// <summary>
			/// Sixteen colours, numbered 0 to 15 in declaration order.
			/// </summary>
			Magenta,
			Yellow,
			Red,
			Cyan,
			Blue,
			Green,
			Snow,
			Aquamarine,
			Brown,
			Pink,
			Gray,
			Orange,
			GreenYellow,
			DarkSlateBlue,
			Firebrick,
			Olive
		}

		private Bitmap bmp;
		private uint x;
		private uint y;
		private uint buttonValue;
		private bool selected;

		public uint ButtonValue
		{
			get
			{
				return buttonValue;
			}
			set
			{
				buttonValue = value;
			}
		}
		
		public Bitmap Bmp
		{
			get
			{
				return bmp;
			}
			set
			{
				bmp = value;
			}
		}

		public bool Selected
		{
			get
			{
				return selected;
			}
			set
			{
				selected = value;
			}
		}

		public uint X
		{
			get
			{
				return x;
			}
			set
			{
				x = value;
			}
		}

		public uint Y
		{
			get
			{
				return y;
			}
			set
			{
				y = value;
			}
		}
		

	}
}
