using System;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// The visibility of the sub types of one kind of base object (one flag per sub type).
	/// </summary>
	[Serializable]
	public class VisibilitySubType : ICloneable
	{
		private readonly Type baseObjectType;
		private readonly bool[] flags;

		public VisibilitySubType(Type baseObjectType, int subTypeCount)
		{
			this.baseObjectType = baseObjectType;
			this.flags = new bool[subTypeCount];
		}

		public VisibilitySubType(VisibilitySubType source)
		{
			this.baseObjectType = source.baseObjectType;
			this.flags = (bool[])source.flags.Clone();
		}

		public Type BaseObjectType
		{
			get { return this.baseObjectType; }
		}

		/// <summary>
		/// The flag of each sub type: true for visible.
		/// </summary>
		public bool[] Flags
		{
			get { return this.flags; }
		}

		public void SelectAll()
		{
			for (int i = 0; i < this.flags.Length; i++)
			{
				this.flags[i] = true;
			}
		}

		public void SelectNone()
		{
			for (int i = 0; i < this.flags.Length; i++)
			{
				this.flags[i] = false;
			}
		}

		public void SelectionInvert()
		{
			for (int i = 0; i < this.flags.Length; i++)
			{
				this.flags[i] = !this.flags[i];
			}
		}

		/// <summary>
		/// True when at least one of the sub type flags is not set.
		/// </summary>
		public bool HasUncheckedFlags
		{
			get { return Array.IndexOf(this.flags, false) >= 0; }
		}

		/// <summary>
		/// Takes the flag values of another sub type; flags beyond the shorter length stay.
		/// </summary>
		public void CopyFlagValuesFrom(VisibilitySubType source)
		{
			Array.Copy(source.flags, this.flags, Math.Min(source.flags.Length, this.flags.Length));
		}

		public object Clone()
		{
			return new VisibilitySubType(this);
		}
	}
}
