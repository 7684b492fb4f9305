/*
 * Event data carrying the first and second buttons of a switch, both passed in through the
 * constructor.
 */
using System;

namespace Buttons 
{
	public class MatrixSwitchButtonsEventArgs:EventArgs
	{
		public ButtonItem first=null;
		public ButtonItem second=null;

		public MatrixSwitchButtonsEventArgs(ButtonItem first, ButtonItem second)
		{
			this.first=first;
			this.second=second;
		}

	}
}
