using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that adds its own entries to the context menu.
	/// </summary>
	public interface ICustomTaskProvider
	{
		/// <summary>
		/// Adds the object's tasks; false when it has none.
		/// </summary>
		bool AddCustomTasks(CustomTaskList customTasks);
	}
}
