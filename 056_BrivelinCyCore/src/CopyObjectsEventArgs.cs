using System;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Tells which copies are being made or were made (copy, paste, clone).
	/// </summary>
	public class CopyObjectsEventArgs : EventArgs
	{
		private readonly BaseObjectCollList objects;

		public CopyObjectsEventArgs(BaseObjectCollList objects)
		{
			this.objects = objects;
		}

		public BaseObjectCollList Objects
		{
			get { return this.objects; }
		}
	}
}
