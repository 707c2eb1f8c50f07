using Torvolio.PrilaZo.IO;

namespace Torvolio.CaltaRa.Elements.SolidConstruction
{
	/// <summary>
	/// Writer contract for solid construction data, layered on the general TORVOLIO writer.
	/// </summary>
	public interface ISolidConstructionWriter : ITorvolioWriter, IWriter
	{
		/// <summary>
		/// Returns whether writing succeeded rather than throwing, so callers must check the
		/// result.
		/// </summary>
		bool Write(SolidConstructionProperties solidProps, string fileName);
	}
}
