namespace Torvolio.CyCore.Graphics3D
{
	using System;
	
	
	using Torvolio.CyMath;
	using Torvolio.PrilaZo;
	
	
	/// <summary>
	/// Summary description for Replacement2D.
	/// </summary>
	[Serializable]
	public class Replacement2D : IDisposable
	{
		/// <summary>
		/// Storage for the collection of V2DObjects.
		/// </summary>
		private readonly V2D.V2DObjectList v2DObjects;

		/// <summary>
		/// Indication if the class is disposed. Used to implement dispose pattern.
		/// </summary>
		private bool isDisposed = false;


		/// <summary>
		/// Initialize a new instance of the Brivelin.CyCore.Graphics3D.Replacement2D class.
		/// </summary>
		/// <param name="v2DObjects">A collection of copies of V2DObject instances.</param>
		public Replacement2D(Torvolio.CyCore.V2D.V2DObjectList v2DObjects)
		{
			// Entries are added by reference; only the list itself is new.
			if(v2DObjects == null)
				throw new BaseArgumentNullException("v2DObjects");
			this.v2DObjects = new Torvolio.CyCore.V2D.V2DObjectList(v2DObjects.Count);
			if(v2DObjects.Count > 0)
				this.v2DObjects.AddRange(v2DObjects);
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="Replacement2D"/> class as a copy from another instance.
		/// </summary>
		/// <param name="source">A <see cref="Replacement2D"/> instance to copy from.</param>
		public Replacement2D(Replacement2D source)
		{			
			if(source == null)
				throw new BaseArgumentNullException("source");
			if(source.v2DObjects != null)
			{
				// Each entry is cloned and given new line and fill properties, so disposing this
				// instance cannot dispose those of the source.
				this.v2DObjects = new V2D.V2DObjectList(source.v2DObjects.Count);
				foreach(Torvolio.CyCore.V2D.V2DObject obj in source.v2DObjects)
				{
					V2D.V2DObject cpy = (V2D.V2DObject) obj.Clone();
					// Give the copy its own line and fill properties.
					if(obj.LineProps != null)
						cpy.LineProps = new Torvolio.CyGUI.Drawing.LineProperties(obj.LineProps);
					if(obj.FillProps != null)
						cpy.FillProps = new Torvolio.CyGUI.Drawing.FillProperties(obj.FillProps);
					this.v2DObjects.Add(cpy);
				}
			}
			else
			{
				this.v2DObjects = new V2D.V2DObjectList();
			}
		}
		/// <summary>
		/// Performs application-defined tasks associated with freeing, releasing,
		/// or resetting unmanaged resources.
		/// </summary>
		/// <param name="disposing">True to release the managed resources as well.</param>
		protected virtual void Dispose(bool disposing)
		{
			if(!this.isDisposed)
			{
				if(disposing)
				{
					// Disposes the line and fill properties of every held object; instances that
					// share them with another list affect that list too.
					foreach(V2D.V2DObject obj in this.V2DObjects)
					{
						if(obj != null)
						{
							if(obj.LineProps != null)
								obj.LineProps.Dispose();
							if(obj.FillProps != null)
								obj.FillProps.Dispose();
						}
					}
				}
				this.isDisposed = true;
			}
		}
		/// <summary>
		/// Disposes this Replacement2D instance.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
		}

		/// <summary>
		/// Return a copy of all V2DObjects that are held by this Replacement2D object.
		/// </summary>
		/// <returns>A V2DObject collection.</returns>
		public V2D.V2DObjectList CreateV2DObjectList()
		{
			V2D.V2DObjectList rep;
			if(this.v2DObjects.Count > 0)
			{
				rep = new V2D.V2DObjectList(this.v2DObjects.Count);
				// Copy() supplies the entries returned; this holder's list is left unchanged.
				rep.AddRange(this.v2DObjects.Copy());
			}
			else
			{
				rep = new V2D.V2DObjectList();
			}
			return rep;
		}

		/// <summary>
		/// Transforms all V2DObjects with specified matrix.
		/// </summary>
		/// <param name="matrix">A Matrix4 object.</param>
		public void Transform(Matrix4 matrix)
		{
			foreach(V2D.V2DObject obj in this.v2DObjects)
			{
				if(obj != null)
					obj.Transform(matrix);
			}
		}


		#region Public properties

		/// <summary>
		/// Gets a collection of V2DObjects held by this Replacement2D instance.
		/// </summary>
		public V2D.V2DObjectList V2DObjects
		{
			get
			{
				return this.v2DObjects;
			}
		}
		#endregion // Public properties
	}
}
