using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo.IO;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// Writes the 2D drawing of a document, the shapes of its active 2D view, as DXF into a file,
	/// through the DXF writer the application has registered.
	/// </summary>
	internal class DXFExport
	{
		private readonly Document document;

		internal DXFExport(Document document)
		{
			this.document = document;
		}

		/// <summary>
		/// Writes the shapes to the file; false when the document's active view is no 2D view or
		/// no DXF writer is registered.
		/// </summary>
		internal bool ExportTo(string fileName)
		{
			ViewMan2D viewMan = Application.ActiveViewMan as ViewMan2D;
			if (document == null || viewMan == null || viewMan.ViewManDoc != document)
			{
				return false;
			}
			IGraphics2DWriter writer = IOManager.FindWriterByExtension(".dxf") as IGraphics2DWriter;
			if (writer == null)
			{
				return false;
			}
			V2DObjectList shapes = new V2DObjectList();
			foreach (BaseObjectV2DObjectListPair pair in viewMan.ObjectV2DDictionary)
			{
				shapes.AddRange(pair.Value);
			}
			return writer.Write(shapes, fileName);
		}
	}
}
