using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// A ribbon tab that a plug-in adds (or fills) with its groups; the images of the groups'
	/// entries and tools come from <see cref="ToolsImageList"/>.
	/// </summary>
	public class RibbonTabData
	{
		private readonly string ribbonId;
		private readonly ImageList toolsImageList;
		private readonly List<RibbonGroupData> groups = new List<RibbonGroupData>();

		public RibbonTabData(string ribbonId, ImageList toolsImageList)
		{
			this.ribbonId = ribbonId;
			this.toolsImageList = toolsImageList;
			this.RibbonText = ribbonId;
		}

		/// <summary>
		/// The key of the tab.
		/// </summary>
		public string RibbonId
		{
			get { return this.ribbonId; }
		}

		/// <summary>
		/// The caption of the tab.
		/// </summary>
		public string RibbonText { get; set; }

		/// <summary>
		/// The images of the entries and tools.
		/// </summary>
		public ImageList ToolsImageList
		{
			get { return this.toolsImageList; }
		}

		/// <summary>
		/// The groups of the tab.
		/// </summary>
		public List<RibbonGroupData> Groups
		{
			get { return this.groups; }
		}
	}
}
