using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;

namespace A
{
	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
	[DebuggerNonUserCode]
	internal class Resources
	{
		private static ResourceManager resourceMan;

		private static CultureInfo resourceCulture;

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager ResourceManager
		{
			get
			{
				if (resourceMan == null)
				{
					resourceMan = new ResourceManager(FX.L(1), typeof(Resources).Assembly);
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

		internal static string strDataTransfer => ResourceManager.GetString(FX.L(10), resourceCulture);

		internal static string strSectionalDataTransfer => ResourceManager.GetString(FX.L(41), resourceCulture);

		internal static string strSectionalLayerNamePlural => ResourceManager.GetString(FX.L(90), resourceCulture);

		internal static Bitmap turn_left => (Bitmap)ResourceManager.GetObject(FX.L(145), resourceCulture);

		internal static Bitmap turn_right => (Bitmap)ResourceManager.GetObject(FX.L(164), resourceCulture);

		internal Resources()
		{
		}
	}
}
