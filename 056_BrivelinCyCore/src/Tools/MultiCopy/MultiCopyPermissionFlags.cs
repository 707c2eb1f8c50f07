using System;

namespace Torvolio.CyCore.Tools.MultiCopy
{
	/// <summary>
	/// The ways of copying an object allows (<see cref="ToolMultiCopyOptions.Permissions"/>); each
	/// object to be copied may take some away.
	/// </summary>
	[Flags]
	public enum MultiCopyPermissionFlags
	{
		None = 0,
		/// <summary>The copies follow each other by the picked vector.</summary>
		ArrayStep = 1 << 0,
		/// <summary>The copies share the picked vector out evenly.</summary>
		ArraySpace = 1 << 1,
		/// <summary>The copies are laid out along the object's normal.</summary>
		ArrayNormal = 1 << 2,
		/// <summary>The copies may be turned about the vertical axis.</summary>
		RotationZ = 1 << 3,
		/// <summary>The copies may be turned about horizontal axes.</summary>
		RotationXY = 1 << 4,
		/// <summary>The copies may be mirrored.</summary>
		Mirror = 1 << 5,
		All = ArrayStep | ArraySpace | ArrayNormal | RotationZ | RotationXY | Mirror
	}
}
