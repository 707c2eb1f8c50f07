using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.SurfaceEditor
{
	/// <summary>
	/// The properties of a BaseSurface: size, offset, contours and material of the shared surface settings.
	/// </summary>
	[Serializable]
	public class SurfaceProperties : BaseSurfaceProperties, ICyDialogPageProvider
	{
		/// <summary>
		/// Initializes a new instance for BaseSurface objects with the program's default material.
		/// </summary>
		public SurfaceProperties()
			: base(typeof(BaseSurface), 0, AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial"))
		{
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		public SurfaceProperties(SurfaceProperties source)
			: base(source)
		{
		}

		/// <summary>
		/// Serialization constructor.
		/// </summary>
		protected SurfaceProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			return new SurfaceProperties(this);
		}

		/// <summary>
		/// Adds the surface page (Brivelin.PlugIns.SurfaceEditor.SurfacePropertiesPage), the page that edits
		/// these properties, under the parent page or at the dialog's top level.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
				return false;

			var page = new Brivelin.PlugIns.SurfaceEditor.SurfacePropertiesPage();
			page.SetDataReference(this);
			page.ListImage = ResourceHelper.LoadBitmap("imgSurfaceEditor");
			page.TreeImage = page.ListImage;
			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(page);
			else
				args.PageContainer.PageNodes.Add(page);
			return true;
		}
	}
}
