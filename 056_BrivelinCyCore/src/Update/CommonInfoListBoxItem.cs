using System;
using System.Drawing;
using Torvolio.PrilaZo.Update;

namespace Torvolio.CyCore.Update
{
	/// <summary>
	/// An entry of a <see cref="CommonInfoListBox"/>: an update, plug-in, add-on or news entry with
	/// its check mark, its tool tip image (fetched into a temporary file) and whether its download
	/// is suspended.
	/// </summary>
	public class CommonInfoListBoxItem
	{
		private readonly ICommonInfo commonInfo;

		public CommonInfoListBoxItem(ICommonInfo commonInfo)
		{
			if (commonInfo == null)
			{
				throw new ArgumentNullException("commonInfo");
			}
			this.commonInfo = commonInfo;
		}

		public ICommonInfo CommonInfo
		{
			get { return this.commonInfo; }
		}

		public bool ItemChecked { get; set; }

		/// <summary>
		/// The temporary file the tool tip image is downloaded to.
		/// </summary>
		public string ToolTipFile { get; set; }

		public Image ToolTipImage { get; set; }

		public bool SuspendedDownload { get; set; }

		public override string ToString()
		{
			return this.commonInfo.Name ?? string.Empty;
		}
	}
}
