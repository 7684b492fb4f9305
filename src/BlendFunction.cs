/*
 * Four bytes in fixed sequential order for passing to native code: blend operation, flags,
 * constant alpha and alpha format.
 */
using System.Runtime.InteropServices;

namespace Buttons
{
	[StructLayout(LayoutKind.Sequential)]
	public struct BlendFunction
	{
		public byte BlendOp;			// 0
		public byte BlendFlags;			// 0
		public byte SourceConstantAlpha;
		public byte AlphaFormat;
	};
}
