using System;
using System.Collections;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// Comparer for V2DObjectList's
	/// <see cref="BaseObject"/>
	/// </summary>
	public class V2DObjectListComparer : IComparer
	{		
		public V2DObjectListComparer()
		{
		}

		public int Compare(Object obj1, Object obj2)
		{
			if ( ! (obj1 is V2DObjectList ) )
			{
				Logging.Log(this,"V2DObjectListComparer::Compare",
					"Objects must be of type V2DObjectList", LoggingType.Error);
				throw new ArgumentException("Objects must be of type V2DObjectList");
			}
			if ( ! (obj2 is V2DObjectList ) )
			{
				Logging.Log(this,"V2DObjectListComparer::Compare",
					"Objects must be of type V2DObjectList", LoggingType.Error);				
				throw new ArgumentException("Objects must be of type V2DObjectList");
			}

			// An empty list compares equal to any other list.
			if (((V2DObjectList)obj1).Count == 0 || ((V2DObjectList)obj2).Count == 0)
				return 0;
			
			V2DObject v2dObject1 = ((V2DObjectList)obj1)[0];
			V2DObject v2dObject2 = ((V2DObjectList)obj2)[0];

			BaseObject owner1 = v2dObject1.Owner;
			BaseObject owner2 = v2dObject2.Owner;

			// Equal priorities return 0, so the comparison is symmetric. Owners must
			// be non-null.
			if (owner1.DrawingPriority < owner2.DrawingPriority)
				return -1;
			else if (owner1.DrawingPriority > owner2.DrawingPriority)
				return 1;
			else
				return 0;
		}
	};

	/// <summary>
	/// A list of 2D view objects.
	/// </summary>
	[Serializable]
	public class V2DObjectList : V2DObjectCollList, ISerializable, IDeserializationCallback
	{		
		/// <summary>
		/// Set to true once an Infinite object is added and never cleared again.
		/// </summary>
		private bool isInfinite;


		/// <summary>
		/// This is used internaly for deserialization
		/// </summary>
		private readonly V2DObjectCollList deserializedCollection;		

		/// <summary>
		/// ctor V2DObjectList
		/// </summary>
		public V2DObjectList() 			
		{
			this.isInfinite = false;
		}

		/// <summary>
		/// ctor V2DObjectList
		/// </summary>
		/// <param name="capacity"></param>
		public V2DObjectList(int capacity) : base(capacity)
		{		
			this.isInfinite = false;
		}

		/// <summary>
		/// copy ctor for V2DObjectList
		/// </summary>
		/// <param name="source">V2DObjectList that is used as source</param>
		public V2DObjectList(V2DObjectList source)
		{
			// The copy goes through base.AddRange, which skips the Infinite check in the override;
			// isInfinite is copied directly instead.
			base.AddRange(source.Copy());
			this.isInfinite = source.isInfinite;
		}

		// deserialize ctor
		protected V2DObjectList(SerializationInfo info, StreamingContext context)
		{
			// The items are only held here and added in OnDeserialization, once the whole object
			// graph has been deserialized.
			V2DObjectCollList list = (V2DObjectCollList)info.GetValue("InnerList", typeof(V2DObjectCollList));

			// store it for OnDeserialization callback
			this.deserializedCollection = list;
			isInfinite = (bool)info.GetValue("IsInfinite", typeof(bool));
		}

		/// <summary>
		/// Gets the is infinite.
		/// </summary>
		/// <value>The is infinite.</value>
		public bool IsInfinite
		{
			get
			{
				return isInfinite;
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance is selected.
		/// </summary>
		/// <value><c>true</c> if this instance is selected; otherwise, <c>false</c>.</value>
		public bool IsSelected
		{
			get
			{
				if (this.Count == 0)
					return false;

				// The first object's owner stands for the whole list; that owner must be non-null.
				return this[0].Owner.IsSelected;
			}
		}

		#region overrides

		/// <summary>
		/// cast to type V2DObject
		/// </summary>
		/// <param name="v2dObject"></param>
		public override int Add(V2DObject v2dObject)
		{
			if (v2dObject == null)
				throw new BaseArgumentNullException("v2dObject");

			// An infinite member makes the whole list infinite.
			if (v2dObject.Infinite)
				this.isInfinite = true;
			
			return base.Add(v2dObject);
		}
				
		/// <summary>
		/// cast to type V2DObjectList
		/// </summary>
		/// <param name="collection"></param>
		public override void AddRange(V2DObjectCollList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException("collection");

			IV2DObjectEnumerator enumerator = collection.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					V2DObject currV2DObject = enumerator.Current;
					// Each item goes through Add, so null items throw and infinite items set
					// isInfinite.
					int index = Add(currV2DObject);
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}
		}
		#endregion

		/// <summary>
		/// Gets the drawing rect.
		/// </summary>
		/// <param name="viewMan">The view man.</param>
		/// <param name="viewMap">The view map.</param>
		/// <returns></returns>
		public V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			return GetDrawingRect(viewMan, viewMap, false);
		}

		/// <summary>
		/// Gets the drawing rect.
		/// </summary>
		/// <param name="viewMan">The view man.</param>
		/// <param name="viewMap">The view map.</param>
		/// <param name="snapableObjectsOnly">if set to <c>true</c> [snapable objects only].</param>
		/// <returns></returns>
		public V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap, bool snapableObjectsOnly)
		{
			V2DBoundingBox box = new V2DBoundingBox();
			
			IV2DObjectEnumerator enumerator = this.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					V2DObject currV2DObject = enumerator.Current;

					// When snapableObjectsOnly is set, objects that are not Snapable are left out
					// of the union.
					if (snapableObjectsOnly)
					{
						if (!currV2DObject.Snapable)
							continue;
					}

					// Each object's drawing rect, which includes its line width, is merged into
					// the union.
					box.Add(currV2DObject.GetDrawingRect(viewMan, viewMap));
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}
			
			return box;
		}

		/// <summary>
		/// Gets the bounding box, but exclude V2DText objects.
		/// </summary>
		/// <returns>
		/// a box
		/// </returns>
		public V2DBoundingBox GetBoundingBox()
		{
			V2DBoundingBox box = new V2DBoundingBox();
			
			IV2DObjectEnumerator enumerator = this.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					V2DObject currV2DObject = enumerator.Current;

					// Compound Text has Zero BBox.  Don't allow it.
					if (currV2DObject is V2DText)
						continue;

					// Null view arguments are passed, so this relies on implementations that do
					// not need them, such as V2DMultiLines.
					box.Add(currV2DObject.GetBoundingBox(null, null));
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}
			
			return box;
		}


		/// <summary>
		/// Gets the lines of all objects that take part in the cursor lines.
		/// </summary>
		/// <returns></returns>
		public Line2List GetLines()
		{			
			Line2List list = new Line2List();

			IV2DObjectEnumerator enumerator = GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					V2DObject v2dObject = enumerator.Current;
					
					// Objects marked DontCursorLines give no lines; hidden objects give null and
					// are skipped below.
					if (v2dObject.DontCursorLines)
						continue;

					Line2List lines = v2dObject.GetLines();
					
					if (lines != null)
					{
						if (lines.Count > 0)
							list.AddRange(lines);
					}
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}

			return list;
		}

		/// <summary>
		/// Transforms every object of the list by the matrix.
		/// </summary>
		public void Transform(Matrix4 matrix)
		{
			if (matrix == null)
				throw new BaseArgumentNullException("matrix");

			IV2DObjectEnumerator enumerator = this.GetEnumerator();
			while (enumerator.MoveNext())
			{
				enumerator.Current.Transform(matrix);
			}
		}

		/// <summary>
		/// Moves every object of the list by the translation.
		/// </summary>
		public void Translate(Vector2 translation)
		{
			Transform(Matrix4.Translation(translation.x, translation.y, 0.0));
		}

		/// <summary>
		/// Clamps the coordinates of every object of the list into [minVal, maxVal].
		/// </summary>
		public void ClipBounds(double minVal, double maxVal)
		{
			IV2DObjectEnumerator enumerator = this.GetEnumerator();
			while (enumerator.MoveNext())
			{
				enumerator.Current.ClipBounds(minVal, maxVal);
			}
		}

		/// <summary>
		/// Promotes the owner.
		/// </summary>
		/// <param name="newOwner">The new owner.</param>
		public void PromoteOwner(BaseObject newOwner)
		{
			if (newOwner == null)
				throw new BaseArgumentNullException("newOwner");

			IV2DObjectEnumerator enumerator = this.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					// Every member's Owner is replaced by the new owner.
					enumerator.Current.Owner = newOwner;
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}
		}
		
		/// <summary>
		/// Clones this instance.
		/// </summary>
		/// <returns></returns>
		public override object Clone()
		{
			return new V2DObjectList(this);
		}

		/// <summary>
		/// custom serialization
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{		
			// prepare the list
			V2DObjectCollList list = this.Copy();

			info.AddValue("InnerList", list);
			info.AddValue("IsInfinite", isInfinite);
		}
	
		/// <summary>
		/// Perform custom deserialization, called afterwards of regular deserialization.
		/// </summary>
		/// <param name="sender"></param>
		public void OnDeserialization(Object sender)
		{
			// restore previously stored collection
			if (deserializedCollection != null)
			{
				// base.AddRange adds the items without the null and Infinite checks; isInfinite
				// was already restored in the constructor.
				base.AddRange(deserializedCollection);			
			}
		}
	}
}
