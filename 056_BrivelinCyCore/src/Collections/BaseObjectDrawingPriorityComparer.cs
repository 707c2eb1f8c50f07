using System;
using System.Collections;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// Orders base objects by drawing priority (lower first); objects of equal priority by their
	/// identity, so that two different objects never compare equal.
	/// </summary>
	public class BaseObjectDrawingPriorityComparer : IComparer
	{
		public int Compare(object x, object y)
		{
			IBaseObject a = x as IBaseObject;
			IBaseObject b = y as IBaseObject;
			if (a == null || b == null)
			{
				return (a == null ? 0 : 1) - (b == null ? 0 : 1);
			}

			int order = a.DrawingPriority.CompareTo(b.DrawingPriority);
			return order != 0 ? order : a.ObjectGuid.CompareTo(b.ObjectGuid);
		}
	}
}
