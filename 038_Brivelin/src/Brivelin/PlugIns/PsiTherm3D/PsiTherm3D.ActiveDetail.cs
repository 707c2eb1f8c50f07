/*
 * Provides helpers and support types for the PsiTherm3D plug-in. One helper finds the active
 * document's 3D detail element, and another returns its collision child element, creating and
 * inserting that child if it is absent. The file also defines the PsiEventArgs event payload, the
 * event delegate signatures, and ResourceHelper, which loads embedded bitmaps and localized
 * strings. ResourceHelper's string lookup falls back to the requested key, so a missing resource
 * never leaves the UI without text.
 */
using System.Data;
using System.Drawing;
using System.Reflection;

using Brivelin;
using Brivelin.Util;
using Brivelin.CyCore;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.GUI;
using Brivelin.CyCore.GUI.Commands;

using Brivelin.PrilaZo;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;

using Brivelin.BridaRen;
using Brivelin.BridaRen.Geo3D;
using Brivelin.BridaRen.FieldCalculations;

using Brivelin.CyGUI.CyControls;

using Brivelin.CyPlugIn;

using Brivelin.CyVisu;

using Brivelin.CyAEC;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Elements.Models;
using Brivelin.CyAEC.GUI;

using Brivelin.CyMitt;
using Brivelin.CyDetail2D;
using Brivelin.CyDetail2D.Elements;
using Brivelin.CyDetail2D.Elements.Spaces;
using Brivelin.CyDetail2D.Elements.Walls;
using Brivelin.CyDetail2D.Elements.EnergyLayers;

using Brivelin.CySolid;

using Brivelin.PlugIns.PsiTherm3D.Commands;


using Brivelin.PlugIns.PsiTherm3D.Tools;
using Brivelin.CyGUI.WinForms.Events;
using Brivelin.CyGUI.WinForms;

using Brivelin.PlugIns.PsiTherm3D.DockFormsAndPanels;

using System.Windows.Forms;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.CyGui;
using Infragistics.Win.UltraWinExplorerBar;
using Infragistics.Win.UltraWinToolbars;
using Brivelin.PlugIns.PsiTherm3D.UserControls;
using System.Collections.Concurrent;
using Brivelin.CyGUI.WinForms.UserControls;

using Brivelin.CyVisu.Geometry;
using DortaRo.Common;
using DortaRo.Common.Manager;
using Brivelin.Projects.PsiTherm3D.Util;
using Brivelin.PlugIns.PsiTherm3D.Views;

namespace Brivelin.PlugIns.PsiTherm3D
{
	public partial class PsiTherm3D: IPlugIn, ILicenseComponent, ILicenseComponentDialog
	{
		/// <summary>
		/// Goes through the foil of the active document; Find is only called when a foil exists,
		/// otherwise null is returned.
		/// </summary>
		internal static PsiDetail3DElement GetPsiDetail3DElement()
		{
			BFoilInternal foil = GetFoil(Brivelin.CyCore.Application.ActiveDocument);
			if (foil != null)
			{
				return PsiDetail3DElement.Find(foil);
			}
			return null;
		}

		/// <summary>
		/// Returns the detail's existing collision element if there is one; otherwise it builds a
		/// new one, so repeated calls yield the same element once it has been created.
		/// </summary>
		internal static PsiCollisionElement GetOrCreatePsiCollisionElement()
		{
			try
			{
				PsiDetail3DElement detail = GetPsiDetail3DElement();
				if (detail != null)
				{
					PsiCollisionElement element = detail.GetPsiCollisionElement();
					if (element != null)
					{
						return element;
					}

					// Stored base properties registered for PsiCollisionElement under key 0 take
					// precedence; new default properties are built only when none are found.
					PsiCollisionProperties properties = (PsiCollisionProperties)Brivelin.CyCore.Application.BaseProps.FindBaseProperties(typeof(PsiCollisionElement), 0, typeof(PsiCollisionProperties));
					if (properties == null)
					{
						properties = new PsiCollisionProperties(typeof(PsiCollisionElement), 0);
					}

					element = new PsiCollisionElement(detail.Document, properties);

					// The new element is first attached as a child of the detail and then inserted
					// into the document under the detail's foil.
					int index = detail.AddChildElement(element, false);

					detail.Document.Insert(element, detail.Foil);
					return element;
				}
				return null;
			}
			catch
			{
				// Any exception during lookup or creation ends in null, so callers cannot tell a
				// failure apart from a missing detail.
				return null;
			}
		}
	}

	#region PsiEvent

	/// <summary>
	/// Payload for the plug-in events; a handler can hand a value back through returnedData, and
	/// the two-argument constructor leaves description at its default.
	/// </summary>
	public class PsiEventArgs
	{
		public object sender;
		public object data;
		public object returnedData;
		public ePsiEventArgsDescription description;

		public PsiEventArgs(object sender, object data)
		{
			this.sender = sender;
			this.data = data;
		}

		public PsiEventArgs(object sender, object data, ePsiEventArgsDescription des)
		{
			this.sender = sender;
			this.data = data;
			this.description = des;
		}
	}

	public class PsiTherm3DEvents
	{
		public delegate void OnChangeCalculatePropertiesEventHandler(PsiEventArgs args);

		public delegate void OnChangeDrawingPropertiesEventHandler(PsiEventArgs args);
	}

	#endregion

	#region ResourceHelper

	public sealed class ResourceHelper
	{

		// Resource manager for plugin resources
		private static System.Resources.ResourceManager rm;

		static ResourceHelper()
		{
			rm = new System.Resources.ResourceManager("Brivelin.PlugIns.PsiTherm3D.Resources.PsiTherm3D", typeof(ResourceHelper).Assembly);
		}

		public ResourceHelper()
		{
		}

		/// <summary>
		/// Loads the image from an embedded resource named "Resources." plus the given name,
		/// resolved relative to the PsiTherm3D type; the caller owns and disposes the returned
		/// bitmap.
		/// </summary>
		public static Bitmap LoadBitmap(string name)
		{
			return new Bitmap(typeof(PsiTherm3D), "Resources." + name);
		}

		public static Bitmap LoadBitmap(string name, int size)
		{
			// The source bitmap is disposed after a resized copy is made; size 16 gives a 16x16
			// copy whatever the source's aspect ratio.
			using (Bitmap bitmap = new Bitmap(typeof(PsiTherm3D), "Resources." + name))
			{
				return new Bitmap(bitmap, size, size);
			}
		}

		public static Bitmap LoadBitmap(string name, int sizeX, int sizeY)
		{
			using (Bitmap bitmap = new Bitmap(typeof(PsiTherm3D), "Resources." + name))
			{
				return new Bitmap(bitmap, sizeX, sizeY);
			}
		}

		/// <summary>
		/// Returns the key itself when the string is missing or the lookup throws.
		/// </summary>
		public static string GetString(string name)
		{
			try
			{
				string result = rm.GetString(name);
				if (result == null)
					return name;
				return result;
			}
			catch
			{
				return name;
			}
		}
	}

	#endregion
}
