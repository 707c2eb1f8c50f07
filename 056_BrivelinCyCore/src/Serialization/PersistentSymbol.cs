using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// The content of a symbol file or of a symbol chunk (e.g. the 2D replacement stored in a mesh
	/// file): the 2D view objects of the symbol, the transformation they are placed with and
	/// whether they are stretched to the footprint of the object they stand for.
	/// </summary>
	[Serializable]
	public class PersistentSymbol : ISerializable
	{
		private V2DObjectList v2DObjects;
		private Matrix4 transformation;
		private bool scaleToObject;

		public PersistentSymbol(V2DObjectList v2DObjects)
			: this(v2DObjects, null, false)
		{
		}

		public PersistentSymbol(V2DObjectList v2DObjects, Matrix4 transformation)
			: this(v2DObjects, transformation, false)
		{
		}

		/// <param name="v2DObjects">The objects of the symbol (the list is held, not copied).</param>
		/// <param name="transformation">Their placement; null for none.</param>
		/// <param name="scaleToObject">Whether the symbol is stretched to the object's footprint.</param>
		public PersistentSymbol(V2DObjectList v2DObjects, Matrix4 transformation, bool scaleToObject)
		{
			this.v2DObjects = v2DObjects;
			this.transformation = transformation;
			this.scaleToObject = scaleToObject;
		}

		protected PersistentSymbol(SerializationInfo info, StreamingContext context)
		{
			this.v2DObjects = (V2DObjectList)info.GetValue("V2DObjects", typeof(V2DObjectList));
			this.transformation = (Matrix4)info.GetValue("Transformation", typeof(Matrix4));
			this.scaleToObject = info.GetBoolean("ScaleToObject");
		}

		public V2DObjectList V2DObjects
		{
			get { return this.v2DObjects; }
			set { this.v2DObjects = value; }
		}

		/// <summary>
		/// The placement of the objects; null for none.
		/// </summary>
		public Matrix4 Transformation
		{
			get { return this.transformation; }
			set { this.transformation = value; }
		}

		public bool ScaleToObject
		{
			get { return this.scaleToObject; }
			set { this.scaleToObject = value; }
		}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("V2DObjects", this.v2DObjects);
			info.AddValue("Transformation", this.transformation);
			info.AddValue("ScaleToObject", this.scaleToObject);
		}
	}
}
