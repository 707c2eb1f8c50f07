using System;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// The data of a project start category: the new document, its foil and the start scale; the handler puts the
	/// view it made into returnedData.
	/// </summary>
	public class ProjectStartCategorieEventArgs : EventArgs
	{
		public object dataDoc;
		public object dataFoil;
		public double scale;
		public object returnedData;

		public ProjectStartCategorieEventArgs(object dataDoc, object dataFoil, double scale)
		{
			this.dataDoc = dataDoc;
			this.dataFoil = dataFoil;
			this.scale = scale;
		}
	}
}
