using System;

using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;


namespace Torvolio.PlugIns.DxfImport
{
	/// <summary>
	/// Loader that returns graphics from import data handed over through ImportData beforehand; it
	/// does not parse the drawing itself.
	/// </summary>
	public class AcadDrawingLoader : IGraphics2DLoader
	{	
		/// <summary>
		///  The AcadDrawingLoader constructor
		/// </summary>
		public AcadDrawingLoader()
		{
			m_AcadFileTypes = new FileTypeDescriptionList(1);
			m_AcadFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strAcadFileDescription"), 2));
			// One file type description covers both extensions, so the loader is offered for .dxf
			// and .dwg alike.
			m_AcadFileTypes[0].Extensions[0] = ".dxf";
			m_AcadFileTypes[0].Extensions[1] = ".dwg";
		}
		
		#region implementation of IFileSupport
		string ILoader.Name
		{
			get
			{
				return "DXF/DWG File Loader";
			}
		}
		
		FileTypeDescriptionList ILoader.SupportedFileTypes
		{
			get
			{
				return m_AcadFileTypes;
			}
		}
		#endregion

		
		#region implementation of IGraphics2DLoader
		/// <summary>
		///  Returns the previously assigned import data as V2D objects.
		/// </summary>
		/// <param name="fileName"> The full path file name to load. </param>
		/// <returns>
		///  The content of the file as V2D representation (i.e. a symbol), or null if loading the file has failed.
		/// </returns>
		public virtual V2DObjectList Load(string fileName)
		{
			try
			{
				V2DObjectList v2dObjects = null;
				// With no import data assigned, or empty import data, the result is null rather
				// than an empty list.
				if ((m_ImportData == null) || m_ImportData.IsEmpty)
				{
					return v2dObjects;
				}

				v2dObjects = m_ImportData.CreateV2DObjectList(true);
				// Cleared after use, so each assigned import data yields objects only once; a
				// second Load needs a new assignment.
				m_ImportData = null;
				return v2dObjects;
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Load", ex.Message, LoggingType.Error);
				return null;
			}
		}
		#endregion

		
		#region interface for DXf6Plugin
		internal AcadImportData ImportData
		{
			set { m_ImportData = value; }
		}
		#endregion
		

		#region private member variables
		private readonly FileTypeDescriptionList m_AcadFileTypes;
		private AcadImportData m_ImportData;
		#endregion
	}
}
