/*
 * Writer contract whose Write stores SolidConstructionProperties under a file name and returns a
 * bool.
 */
using Brivelin.PrilaZo.IO;

namespace Brivelin.CyAEC.Elements.SolidConstruction
{
	public interface ISolidConstructionWriter : IWriter, IBrivelinWriter
	{
		bool Write(SolidConstructionProperties solidProps, string fileName);
	}
}
