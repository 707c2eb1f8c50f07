using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that replaces the default task of its context menu (and of a double click), which
	/// else opens its properties.
	/// </summary>
	public interface IDefaultTaskCustomizer
	{
		string DefaultTaskMenuEntryText { get; }

		void OnDefaultTask(object sender, EventArgs e);
	}
}
