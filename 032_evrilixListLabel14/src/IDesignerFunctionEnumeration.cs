using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Enumeration through which the engine's extension layer pulls the registered designer
	/// functions, Next handing out up to size items and their count.
	/// </summary>
	public interface IDesignerFunctionEnumeration
	{
		void Next(int size, out object functions, out int count);
		void Skip(int value);
		void Reset();
		IDesignerFunctionEnumeration Clone();
	}
}
