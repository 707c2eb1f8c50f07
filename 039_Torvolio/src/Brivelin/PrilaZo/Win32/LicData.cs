namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// The licence read from one source (licence file or dongle): one LicInfo per feature id.
	/// </summary>
	internal sealed class LicData
	{
		public LicInfo[] info = null;
		public bool valid = false;
		public bool standardLicenseFound = false;
		public string XmlFilePath = null;
		public string XmlHWID = null;
		public string network = null;

		/// <summary>
		/// One entry per feature id, none of them granted: the state before any source is read.
		/// </summary>
		public void InitData(uint[] idFeatures)
		{
			info = new LicInfo[idFeatures.Length];
			for (int i = 0; i < idFeatures.Length; i++)
			{
				info[i] = new LicInfo();
				info[i].id = idFeatures[i];
			}
		}
	}
}
