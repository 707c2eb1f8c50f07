using System;

namespace Torvolio.CyCore.Groups
{
	/// <summary>
	/// An object that can be a member of an object group (saved as a group file and placed as a
	/// <see cref="BBaseObjectGroup"/>). While a group is copied, the objects whose copies are in
	/// the group are marked as cloned, so that they keep their guids and the links between them
	/// stay valid.
	/// </summary>
	public interface IGroupableBaseObject
	{
		bool IsCloned { get; set; }
	}
}
