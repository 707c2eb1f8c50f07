using System;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// A tool that edits existing objects. Registered with Application.RegisterEditToolsData, it is
	/// offered in a view's context menu for a single selected object that its TypeFilter matches
	/// (its handler then gets ViewMapGeo.EditToolContextMenuID as menu ID).
	/// </summary>
	public class EditToolsData : ToolsData
	{
		private readonly ObjectDetectionArgs typeFilter = new ObjectDetectionArgs();

		public EditToolsData(Guid toolID)
			: base(toolID)
		{
		}

		/// <summary>
		/// The kinds of objects the tool edits (empty: all kinds).
		/// </summary>
		public ObjectDetectionArgs TypeFilter
		{
			get { return this.typeFilter; }
		}

		/// <summary>
		/// Whether the tool is offered in 2D views only.
		/// </summary>
		public bool SupportView2DOnly { get; set; }

		/// <summary>
		/// Whether the tool is offered for the object in the given view.
		/// </summary>
		public bool IsOfferedFor(IBaseObject obj, IViewMap viewMap)
		{
			if (this.SupportView2DOnly && !(viewMap is ViewMap2D))
				return false;
			return this.typeFilter.Matches(obj);
		}
	}
}
