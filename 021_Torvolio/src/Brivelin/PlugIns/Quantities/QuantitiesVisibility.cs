/*
 * Describes one quantities visibility entry: a base object type with a sub type index, a group, a
 * quantities type, a Visible switch and flags for the view kinds it is drawn in. Concrete
 * subclasses supply Params and Clone. State travels through the copy constructor and through
 * ISerializable, where GetObjectData writes the keys that the serialization constructor reads
 * back. Older document files that lack DataVersion and DrawingFlags fall back to defaults.
 * Equality and hashing consider only the type, the sub type index and Visible.
 */
using System;
using System.Xml.XPath;
using System.Resources;
using System.Runtime.Serialization;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Xml;
using Brivelin.PrilaZo.Serialization;
using Brivelin.CyCore;
using Brivelin.CyMath;
using Brivelin.CyCore.Serialization;
using Brivelin.CyCore.Collections;

namespace Brivelin.PlugIns.Quantities
{
	[Serializable()]
	public abstract class QuantitiesVisibility : ISerializable, ICloneable
	{
		
		/// <summary>
		/// Flags to determine in which views the object shall be drawn
		/// </summary>
		[Flags()]
		public enum DrawingFlags{
			/// <summary>
			///  Flags to determine in which views the object shall be drawn
			/// </summary>
			None = 0,
			/// <summary>
			///  Flags to determine in which views the object shall be drawn
			/// </summary>
			DrawInTopViews = 0x0001,
			/// <summary>
			///  Flags to determine in which views the object shall be drawn
			/// </summary>
			DrawInSections = 0x0002,
			/// <summary>
			///  Flags to determine in which views the object shall be drawn
			/// </summary>
			DrawIn3DViews = 0x0004
		}
		


		#region fields
		
		/// <summary>
		/// The version written by GetObjectData, which raises DataVersion to it before writing.
		/// </summary>
		private const Int32 MyDataVersion = 1;

		private System.Type baseObjectType;
		private Int32 baseObjectSubTypeIndex;

		protected string subTypeName;

		private Int32 groupId;
		private bool visible;
		private QuantitiesType quantitiesType;

		private Int32 dataVersion;

		/// <summary>
		/// Both lists start empty. Neither the copy constructor nor serialization carries them, so
		/// copies and loaded objects begin with empty lists.
		/// </summary>
		protected Brivelin.CyCore.Collections.TypeList objectsToBeTransparent = new Brivelin.CyCore.Collections.TypeList();
		protected Brivelin.CyCore.Collections.TypeList objectsToBeInvisible = new Brivelin.CyCore.Collections.TypeList();

		protected DrawingFlags drawingFlags;
		#endregion fields

		#region Constructors

		/// <summary>
		/// New entries start hidden, with all three drawing flags set and the current data version.
		/// </summary>
		public QuantitiesVisibility(Type baseObjectType, Int32 subTypeIndex, Int32 groupID, QuantitiesType quantitiesType)
		{
            this.baseObjectType = baseObjectType;
			this.baseObjectSubTypeIndex = subTypeIndex;
			this.groupId = groupID;
			this.visible = false;
			this.quantitiesType = quantitiesType;
			this.dataVersion = MyDataVersion;
			this.drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawInSections | DrawingFlags.DrawIn3DViews;
		}

		public QuantitiesVisibility(QuantitiesVisibility source)
		{
            if (source == null)
                throw new BaseArgumentNullException("source");
			this.baseObjectType = source.baseObjectType;
			this.baseObjectSubTypeIndex = source.baseObjectSubTypeIndex;
			this.subTypeName = source.subTypeName;
			this.groupId = source.groupId;
			this.visible = source.visible;
			this.quantitiesType = source.quantitiesType;
			this.dataVersion = source.dataVersion;
			this.drawingFlags = source.drawingFlags;
		}

		protected QuantitiesVisibility(SerializationInfo info, StreamingContext context)
		{
			string baseObjectTypeDescription = info.GetString("BaseObjectType");
            // Type.GetType returns null when the stored description cannot be resolved, leaving
            // BaseObjectType null.
            this.baseObjectType = System.Type.GetType(baseObjectTypeDescription);
			this.baseObjectSubTypeIndex = info.GetInt32("SubTypeIndex");
			this.subTypeName = info.GetString("SubTypeName");
			this.groupId = info.GetInt32("GroupID");
			this.visible = info.GetBoolean("Visible");
			this.quantitiesType = (QuantitiesType) info.GetValue("QuantitiesType", typeof(QuantitiesType));

			// The defaults are set first so they remain when the file is too old or the loader is
			// not a DocumentLoader.
			this.drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawInSections | DrawingFlags.DrawIn3DViews;
			SerializationContext serializationContext = context.Context as SerializationContext;
			// DataVersion and DrawingFlags are read only from documents of file version 0.2 or
			// higher; for older files the version stays 0 and the flags draw in every view kind.
			if (serializationContext != null && serializationContext.CurrentLoader is DocumentLoader)
			{
				// Example: version 1.0 passes through FileVersionHigh and 0.2 passes through
				// FileVersionLow, while 0.1 fails and keeps the defaults.
				if (serializationContext.FileVersionHigh > 0 || serializationContext.FileVersionLow >= 2)
				{
					this.dataVersion = info.GetInt32("DataVersion");
					this.drawingFlags = (DrawingFlags) info.GetValue("DrawingFlags", typeof(DrawingFlags));
				}
			}
		}

		#endregion Constructors

		#region Properties

		public abstract object[] Params
		{
			get;
		}

		public System.Type BaseObjectType
		{
			get { return this.baseObjectType; }
		}

		public string BaseObjectName
		{
            // Looked up through the application's registry on every read.
            get { return Application.GetRegisteredBaseObjectName(this.baseObjectType); }
		}

		public Int32 SubTypeIndex
		{
			get { return this.baseObjectSubTypeIndex; }
		}

		public string SubTypeName
		{
			get { return this.subTypeName; }
		}

		public Int32 GroupID
		{
			get { return this.groupId; }
		}

		/// <summary>
		/// GroupIndex = GroupID
		/// </summary>
		public Int32 GroupIndex
		{
			get { return this.groupId; }
		}

		public bool Visible
		{
			get { return this.visible; }
			set { this.visible = value; }
		}

		public QuantitiesType QuantitiesType
		{
			get { return this.quantitiesType; }
		}

		public String VisibilityID
		{
            // The type name and the sub type index joined by a colon; for example, a type whose
            // full name is X.Y with index 3 gives X.Y:3.
            get { return String.Format("{0}:{1}", this.baseObjectType, this.baseObjectSubTypeIndex); }
		}

		public TypeList ObjectsToBeTransparent
		{
			get { return objectsToBeTransparent; }
		}

		public TypeList ObjectsToBeInvisible
		{
			get { return objectsToBeInvisible; }
		}

		public DrawingFlags DrawFlags
		{
			get { return drawingFlags; }
		}

		#endregion Properties

		protected int DataVersion
		{
			get { return dataVersion; }
			// Assignments pass the stored value and the new one to Util.Max, so with 1 stored, an
			// assignment of 0 still leaves 1.
			set { dataVersion = Brivelin.CyMath.Util.Max(dataVersion, value); }
		}

		#region ISerializable implementation

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Raised to MyDataVersion before writing, so files written now carry DataVersion and
			// DrawingFlags for the serialization constructor to read.
			DataVersion = MyDataVersion;

            // These key names must stay equal to the ones read by the serialization constructor.
            // The type is written as a description that Type.GetType has to resolve there.
            info.AddValue("BaseObjectType", Brivelin.PrilaZo.Serialization.Util.GetSmartTypeDescription(this.baseObjectType));
			info.AddValue("SubTypeIndex", this.baseObjectSubTypeIndex);
			info.AddValue("SubTypeName", this.subTypeName);
			info.AddValue("GroupID", this.groupId);
			info.AddValue("Visible", this.visible);
			info.AddValue("QuantitiesType", this.quantitiesType);
			info.AddValue("DataVersion", this.dataVersion);
			info.AddValue("DrawingFlags", this.drawingFlags);
		}

		/// <summary>
		/// Group, sub type name, quantities type and drawing flags are ignored.
		/// </summary>
		public override bool Equals(object obj)
		{
            if (obj == null)
                return false;
			QuantitiesVisibility other = obj as QuantitiesVisibility;
			// Entries are equal only when their visible flags, type and sub type index all
			// match.
			return other != null && this.baseObjectType == other.baseObjectType &&this.baseObjectSubTypeIndex == other.baseObjectSubTypeIndex && this.visible == other.visible;
		}

        public override int GetHashCode()
        {
            // Uses exactly the fields Equals compares, so equal entries hash alike. Since Visible
            // is settable, changing it while an entry is a set member or a dictionary key leaves
            // the entry filed under its old hash.
            return this.baseObjectType.GetHashCode() ^ this.baseObjectSubTypeIndex.GetHashCode() ^ this.visible.GetHashCode();
        }

		public override string ToString()
		{
			// The registered name of the base type, followed by the sub type name in brackets.
			return String.Format("{0} ({1})", this.BaseObjectName, this.subTypeName);
		}

		public abstract object Clone();

		#endregion ISerializable implementation

		#region operators

		public static bool operator ==(QuantitiesVisibility left, QuantitiesVisibility right)
		{
			// The same reference, including both sides null, counts as equal; a single null side
			// is unequal; otherwise Equals decides.
			if (Object.ReferenceEquals(left, right))
				return true;
			if (Object.ReferenceEquals(left, null) || Object.ReferenceEquals(right, null))
				return false;
			return left.Equals(right);
		}

		public static bool operator !=(QuantitiesVisibility left, QuantitiesVisibility right)
		{
			return !(left == right);
		}

		#endregion operators
	}
}
