using System;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Offers a move/rotate/mirror command on the selected objects to the subscribers before the
	/// document starts its own tool; a subscriber that takes the command over returns true.
	/// </summary>
	public class TransformEventArgs : EventArgs
	{
		public enum eTransformtype
		{
			translation_global,
			rotate_global,
			rotate_local,
			ttMove
		}

		private readonly eTransformtype transformType;
		private readonly IView view;
		private readonly Util.AxisType axis;
		private readonly bool withReferencePoint;
		private readonly Vector3 referencePoint;
		private readonly BaseObjectCollList objects;

		public TransformEventArgs(eTransformtype transformType, IView view, Util.AxisType axis, bool withReferencePoint, Vector3 referencePoint, BaseObjectCollList objects)
		{
			this.transformType = transformType;
			this.view = view;
			this.axis = axis;
			this.withReferencePoint = withReferencePoint;
			this.referencePoint = referencePoint;
			this.objects = objects;
		}

		public eTransformtype TransformType
		{
			get { return this.transformType; }
		}

		public IView View
		{
			get { return this.view; }
		}

		public Util.AxisType Axis
		{
			get { return this.axis; }
		}

		public bool WithReferencePoint
		{
			get { return this.withReferencePoint; }
		}

		/// <summary>
		/// The reference point of the command; null when the user is to pick it.
		/// </summary>
		public Vector3 ReferencePoint
		{
			get { return this.referencePoint; }
		}

		public BaseObjectCollList Objects
		{
			get { return this.objects; }
		}
	}
}
