using System;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Tells which objects of a document are being changed or were changed (moved, rotated, mirrored, resized).
	/// </summary>
	public class ChangeObjectsEventArgs : EventArgs
	{
		private readonly Document document;
		private readonly BaseObjectCollList objects;

		public ChangeObjectsEventArgs(Document document, BaseObjectCollList objects)
		{
			this.document = document;
			this.objects = objects;
		}

		public Document Document
		{
			get { return this.document; }
		}

		public BaseObjectCollList Objects
		{
			get { return this.objects; }
		}
	}
}
