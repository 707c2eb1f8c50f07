/*
 * Exception whose message is read from the string table at a fixed offset.
 */
using System;
using A;

namespace DraraLio
{
	public class FemExceptionCancelByUser : Exception
	{
		public FemExceptionCancelByUser()
			: base(StringTable.Get(4482))
		{
		}
	}
}
