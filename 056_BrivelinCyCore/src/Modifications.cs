using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The changes an object can be asked about (BaseObject.IsMutableBy) and put through. The
	/// single-axis values combine into the general ones (Move = MoveX | MoveY | MoveZ...).
	/// </summary>
	[Flags]
	public enum Modifications
	{
		None = 0,
		MoveX = 1 << 0,
		MoveY = 1 << 1,
		MoveZ = 1 << 2,
		RotateX = 1 << 3,
		RotateY = 1 << 4,
		RotateZ = 1 << 5,
		RotateInViewPlane = 1 << 6,
		MirrorByAxis = 1 << 7,
		MirrorByPlane = 1 << 8,
		MirrowX = 1 << 9,
		MirrowY = 1 << 10,
		Delete = 1 << 11,
		Copy = 1 << 12,
		Transform = 1 << 13,
		ChangeDrawingPriority = 1 << 14,
		AssignProperties = 1 << 15,
		Resize = 1 << 16,
		Scale = 1 << 17,
		Stretch = 1 << 18,
		MoveVertex = 1 << 19,
		Twist = 1 << 20,
		Connect = 1 << 21,
		DeleteOnFoilChange = 1 << 22,
		ObjCenterLine = 1 << 23,
		Deserialize = 1 << 24,
		FromController = 1 << 25,
		MakeCalculatable = 1 << 26,
		Recalculate = 1 << 27,
		UpdateView = 1 << 28,
		DistributeX = 1 << 29,
		DistributeY = 1 << 30,
		StretchPropagate = 1 << 31,
		TranslateXY = MoveX | MoveY,
		Move = MoveX | MoveY | MoveZ,
		Movable = Move,
		Location = Move,
		Position = Move,
		Rotate = RotateX | RotateY | RotateZ,
		Rotated = Rotate,
		all6 = Move | Rotate,
		Orientation = Rotate | RotateInViewPlane,
		Mirror = MirrorByAxis | MirrorByPlane,
		MirrorAble = Mirror,
		CanBeMirrored = Mirror,
		Resized = Resize,
		// the modifications that act across several objects at once (distributing them, a stretch that carries on
		// to the neighbours), and those that change an object's outline
		SharableModifications = DistributeX | DistributeY | StretchPropagate,
		// the modifications that change an object's size
		ResizeObjects = Resize | Scale | Stretch,
		Contour = MoveVertex | Stretch | StretchPropagate,
		TransformMask = Move | Rotate | RotateInViewPlane | Mirror | MirrowX | MirrowY | Transform | Scale,
		All = ~None,
	}
}
