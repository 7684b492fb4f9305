// Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the Windows CE soft keyboard: a device
// this machine does not have. It only keeps the Enabled flag that the game sets.
namespace Microsoft.WindowsCE.Forms
{
	public class InputPanel
	{
		private bool enabled;

		public bool Enabled
		{
			get
			{
				return enabled;
			}
			set
			{
				enabled = value;
			}
		}
	}
}
