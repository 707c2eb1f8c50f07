/*
 * Reads resources by name as a string, a GUID or a bitmap.
 */
using System;
using System.Drawing;

namespace Torvolio.PrilaZo.Globalization {
	public interface IResourceReader {
		string ReadString(string name);
		Guid ReadGuid(string name);
		Bitmap ReadBitmap(string name);
	}
}
