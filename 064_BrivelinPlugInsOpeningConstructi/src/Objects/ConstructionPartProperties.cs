using System;
using System.Runtime.Serialization;

using Torvolio.CyCore;

using Torvolio.CyGUI.Base;

using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <summary>
	///		The properties of a construction object: a copy of one part of the construction (its raster,
	///		frame, a casement, element or parameter) that is drawn and edited; the object copies it back
	///		into the original part on apply.
	/// </summary>
	[Serializable]
	public abstract class ConstructionPartProperties<T> : BaseProperties where T : class, ICloneable, ICopyable<T>
	{
		protected T part;

		protected ConstructionPartProperties(Type baseObjectType, int subType, T part) : base(baseObjectType, subType)
		{
			if (part == null)
				throw new BaseArgumentNullException("part");
			this.part = part.Clone() as T;
		}

		protected ConstructionPartProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
		{
		}

		protected ConstructionPartProperties(ConstructionPartProperties<T> source) : base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			source.CopyValuesTo(this);
		}

		protected ConstructionPartProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.part = info.GetValue("Part", typeof(T)) as T;
		}

		/// <summary>
		///		The copy of the part.
		/// </summary>
		public T PartValue
		{
			get { return this.part; }
		}

		/// <summary>
		///		A copy made by the class's own copy constructor.
		/// </summary>
		public override object Clone()
		{
			return Activator.CreateInstance(GetType(), this);
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			if (destination == this)
				return;
			ConstructionPartProperties<T> props = destination as ConstructionPartProperties<T>;
			if (props == null || props.GetType() != GetType())
				throw new BaseArgumentException("Parameter 'destination' is not of type '" + GetType().Name + "'.");
			base.CopyValuesTo(props);
			props.part = this.part != null ? this.part.Clone() as T : null;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Part", this.part);
		}
	}
}
