using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;

namespace Buttons
{
	[DebuggerNonUserCode]
	internal class cbBitmaps
	{
		private static ResourceManager resourceMan;
		private static CultureInfo resourceCulture;

		internal cbBitmaps()
		{
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceMan, null))
				{
					ResourceManager temp = new ResourceManager("Buttons.cbBitmaps", typeof(cbBitmaps).Assembly);
					resourceMan = temp;
				}
				return resourceMan;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}

		internal static Bitmap bomb
		{
			get
			{
				object obj = ResourceManager.GetObject("bomb", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap bomb_checked
		{
			get
			{
				object obj = ResourceManager.GetObject("bomb_checked", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap bomb_disabled
		{
			get
			{
				object obj = ResourceManager.GetObject("bomb_disabled", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap bomb_unchecked
		{
			get
			{
				object obj = ResourceManager.GetObject("bomb_unchecked", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap level_time
		{
			get
			{
				object obj = ResourceManager.GetObject("level_time", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap pause_checked
		{
			get
			{
				object obj = ResourceManager.GetObject("pause_checked", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap pause_disabled
		{
			get
			{
				object obj = ResourceManager.GetObject("pause_disabled", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap pause_unchecked
		{
			get
			{
				object obj = ResourceManager.GetObject("pause_unchecked", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap sound_checked
		{
			get
			{
				object obj = ResourceManager.GetObject("sound_checked", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap sound_disabled
		{
			get
			{
				object obj = ResourceManager.GetObject("sound_disabled", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap sound_unchecked
		{
			get
			{
				object obj = ResourceManager.GetObject("sound_unchecked", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap swap_all
		{
			get
			{
				object obj = ResourceManager.GetObject("swap_all", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap swap_all_checked
		{
			get
			{
				object obj = ResourceManager.GetObject("swap_all_checked", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap swap_all_disabled
		{
			get
			{
				object obj = ResourceManager.GetObject("swap_all_disabled", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap swap_all_unchecked
		{
			get
			{
				object obj = ResourceManager.GetObject("swap_all_unchecked", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap swap_checked
		{
			get
			{
				object obj = ResourceManager.GetObject("swap_checked", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap swap_disabled
		{
			get
			{
				object obj = ResourceManager.GetObject("swap_disabled", resourceCulture);
				return (Bitmap)obj;
			}
		}

		internal static Bitmap swap_unchecked
		{
			get
			{
				object obj = ResourceManager.GetObject("swap_unchecked", resourceCulture);
				return (Bitmap)obj;
			}
		}
	}
}
