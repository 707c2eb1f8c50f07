using System;
using System.Drawing.Design;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Beams
{
	[Serializable]
	public abstract class AECNcNodeElementProperties : ComponentBaseProperties, ICyDialogDefaultsProvider, ICloneable, ICyDialogPreviewProvider
	{
	#region public fields
		public bool lenXEditable;
	#endregion

	#region private fields
		protected eAxisPosture			mAxisPosture;
		protected NcNode						mNode;
		protected TorvolioPreview					preview3D = null;
		protected BaseNcBeam					previewObject = null;
	#endregion

	#region constructors
		public abstract override Object Clone();

		public AECNcNodeElementProperties(Type baseObjectType, int subType, bool createDefaultMaterials)
			: base(baseObjectType, subType)
		{
			// Starts with a fresh single-node tree holding the same defaults that ReadDefaults
			// falls back to: length 1.0, width 0.1, height 0.2.
			mNode = new NcTree().Root.CreateBeamNode(true, "", new Matrix34(), eAxisPosture.CENTER, 1.0, 0.1, 0.2, 1);

			// create default materials only if dialog for this element is opened
			if (createDefaultMaterials)
				CreateDefaultMaterials();
		}

		public AECNcNodeElementProperties(AECNcNodeElementProperties source)
			: base(source)
		{
			CopyValuesFrom(source);
		}

		public AECNcNodeElementProperties(AECNcNodeElementProperties source, NcNode ncNode)
			: base(source)
		{
			// Copies only the flag and leaves the node alone, because the given ncNode is added as
			// the node of a new tree instead.
			InternalCopyDataFromSource(this, source, false);
			mNode = new NcTree().Root.InsertBough(ncNode);
		}

		~AECNcNodeElementProperties()
		{
			Dispose();
		}

		protected override void Dispose(bool disposing)
		{
			mNode = null;
			base.Dispose(disposing);
		}

		protected AECNcNodeElementProperties(SerializationInfo anSerInfo, StreamingContext aStreamContext)
			: base(anSerInfo, aStreamContext)
		{
			mNode = (NcNode)anSerInfo.GetValue("ncNode", typeof(NcNode));
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("ncNode", mNode);
		}

		/// <summary>
		/// With copyNodes set, the destination gets its own clone of the source node in a tree of its
		/// own (so the clone keeps the node's placement), and later edits to one object do not reach
		/// the other; the box-creation event reports the source node's box object.
		/// </summary>
		private static void InternalCopyDataFromSource(AECNcNodeElementProperties destination, AECNcNodeElementProperties source, bool copyNodes)
		{
			destination.lenXEditable = source.lenXEditable;

			// A null source node leaves the destination node unchanged instead of clearing it.
			if (copyNodes && source.mNode != null)
			{
				destination.mNode = new NcTree().Root.InsertBough(source.mNode);
				AECEvents.FireOnCreateBoxElement(destination, new AECEventArgs(source.mNode.SolidObject));
			}
		}

		private static void InternalCopyDataFromSource(AECNcNodeElementProperties destination, AECNcNodeElementProperties source)
		{
			InternalCopyDataFromSource(destination, source, true);
		}
	#endregion

	#region interface ICloneable, ICyCopyValues
		///' <summary>
		///' Copies the values from this object to the destination object.
		///' </summary>
		///' <param name="destination">Destination is the AECNcNodeElementProperties that receives the data.</param>
		///' <exception cref="ArgumentNullException">If the destination is null.</exception>
		///' <exception cref="ArgumentException">If the destination has not the type AECNcNodeElementProperties.</exception>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");

			// Copying onto itself is skipped, since it would otherwise replace the node with a
			// clone of itself and raise the box event needlessly.
			if (destination == this)
				return;

			// A destination of another type yields null here and is rejected by the test below.
			AECNcNodeElementProperties dest = (destination as AECNcNodeElementProperties);
			if (dest == null)
				throw new BaseArgumentException("Parameter has not type 'AECNcNodeElementProperties'.", "destination");

			base.CopyValuesTo(destination);
			InternalCopyDataFromSource(dest, this);
		}

		///' <summary>
		///' Copies the values from the source object to this object.
		///' </summary>
		///' <param name="source">Source is the AECNcNodeElementProperties that delievers the data.</param>
		///' <exception cref="ArgumentNullException">If the source is null.</exception>
		///' <exception cref="ArgumentException">If the source has not the type AECNcNodeElementProperties.</exception>
		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			if (source == this)
				return;

			AECNcNodeElementProperties src = (source as AECNcNodeElementProperties);
			if (src == null)
				throw new BaseArgumentException("Parameter has not type 'AECNcNodeElementProperties'.", "source");

			base.CopyValuesFrom(source);
			InternalCopyDataFromSource(this, src);
		}
	#endregion

	#region interface ICyDialogDefaultsProvider
		/// <summary>
		/// Every value missing from the category is reset to the constructor default instead of
		/// being kept, so reading a partial category overwrites earlier edits. Returns false only
		/// when there is no category.
		/// </summary>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.ReadDefaults(eventArgs);
			bool ret = true;

			CyConfigCategory cat = eventArgs.ConfigCategory;
			if (cat != null)
			{
				CyConfigOption opt;
				Object val;

				opt = cat.Options["Width"];
				val = (opt != null) ? opt.Value : null;
				// The stored value is unboxed directly, so it must be held as a double; another
				// numeric type throws here.
				if (val != null)
					mNode.SetParaDouble("WY", (double)val);
				else
					mNode.SetParaDouble("WY", 0.1);

				opt = cat.Options["Height"];
				val = (opt != null) ? opt.Value : null;
				if (val != null)
					mNode.SetParaDouble("HZ", (double)val);
				else
					mNode.SetParaDouble("HZ", 0.2);
				
				opt = cat.Options["Length"];
				val = (opt != null) ? opt.Value : null;
				if (val != null)
					mNode.SetParaDouble("LX", (double)val);
				else
					mNode.SetParaDouble("LX", 1.0);
				
				opt = cat.Options["Name"];
				val = (opt != null) ? opt.Value : null;
				if (val != null)
					mNode.Name = (string)val;
				else
					mNode.Name = "";

				opt = cat.Options["AxisPos"];
				val = (opt != null) ? opt.Value : null;
				// The axis posture falls back to the enum's zero value, not to the CENTER posture
				// used in the constructor.
				if (val != null)
					AxisPosture = (eAxisPosture)val;
				else
					AxisPosture = default(eAxisPosture);
			}
			else
				ret = false;

			return ret;
		}

		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.WriteDefaults(eventArgs);
			bool ret = true;

			CyConfigCategory cat = eventArgs.ConfigCategory;
			if (cat != null)
			{
				CyConfigOption opt;

				// Each option is written whenever it exists, including options that were just
				// created with no value.
				opt = cat.Options["Width",  true];	if (opt != null)	opt.Value = mNode.GetParaDouble("WY");
				opt = cat.Options["Height", true];	if (opt != null)	opt.Value = mNode.GetParaDouble("HZ");
				opt = cat.Options["Length", true];	if (opt != null)	opt.Value = mNode.GetParaDouble("LX");
				opt = cat.Options["Name",   true];	if (opt != null)	opt.Value = mNode.Name;
				opt = cat.Options["AxisPos", true];	if (opt != null)	opt.Value = AxisPosture;
			}
			else
				ret = false;

			return ret;
		}
	#endregion

	#region interface ICyDialogPreviewProvider
		public TorvolioPreview Preview3D
		{
			get
			{
				return preview3D; 
			}
			set
			{
				preview3D = value;
			}
		}

		public object PreviewObject
		{
			get
			{
				return previewObject;
			}
		}

		private ISceneNode PreviewObjectCreateSceneNode()
		{
			return ((BConstructionalElement)previewObject).CreateVisualizationObject();
		}

		/// <summary>
		/// The preview beam is created once and kept; each call rebuilds the scene from it, and
		/// nothing happens when no preview control is set.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (preview3D != null)
			{
				if (previewObject == null)
				{
					previewObject = new BaseNcBeam(null, this);
					preview3D.Tag = previewObject;
				}
				
				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject(PreviewObjectCreateSceneNode());
				preview3D.ShowAll();
			}
		}

		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			try
			{
				if (preview3D != null)
				{
					if (previewObject == null)
					{
						previewObject = new BaseNcBeam(null, this);
						preview3D.Tag = previewObject;
					}
					else
						((BaseObject)previewObject).ApplyDataToObject(this, eventArgs);
					
					preview3D.Scene.ClearScene();
					preview3D.Scene.AddObject(PreviewObjectCreateSceneNode());
					preview3D.Refresh();
				}
			}
			catch (System.Exception exc)
			{
				// Errors while updating the preview are swallowed, so a failing preview never
				// interrupts dialog editing.
				exc.ToString();
			}
		}

		private void TorvolioPreviewObjectMoving(Object sender, IObjectPickedEventArgs e)
		{
		}

		private void TorvolioPreviewObjectMoved(Object sender, IObjectPickedEventArgs e)
		{
		}
	#endregion

	#region other public methods
		/// <summary>
		/// This method returns the translation between the crosssection ref points and the crosssection of the beam 
		/// relative to the center (y=0, z=0)
		/// </summary>
		/// <param name="refPoint">The crosssection ref point to evaluate (NHOCHSTANDORT_SCHWERPUNKT-1 based)</param>
		/// <returns>The translation between the crosssection ref points and the crosssection of the beam relative to the center</returns>
		public Vector3 GetCrosssectionCenterMovement(int refPoint)
		{
			double wy2 = this.Width * 0.5;
			double hz2 = this.Height * 0.5;

			switch (refPoint)
			{
				// Offsets are half the section size, so for Width 0.2 and Height 0.4 each corner
				// lies 0.1 sideways and 0.2 up or down from the centre; the X part is always zero
				// because only the cross-section moves.
				case (int)eAxisPosture.eCenter:			return new Vector3(   0.0,    0.0,    0.0);
				case (int)eAxisPosture.eTopLeft:			return new Vector3(   0.0, -wy2,  hz2);
				case (int)eAxisPosture.eTopRight:  		return new Vector3(   0.0,  wy2,  hz2);
				case (int)eAxisPosture.eBottomLeft:  		return new Vector3(   0.0,  wy2, -hz2);
				case (int)eAxisPosture.eBottomRight: 		return new Vector3(   0.0, -wy2, -hz2);
				case (int)eAxisPosture.eTopMiddle:   		return new Vector3(   0.0,    0.0,  hz2);
				case (int)eAxisPosture.eRightMiddle: 		return new Vector3(   0.0,  wy2,    0.0);
				case (int)eAxisPosture.eBottomMiddle:  		return new Vector3(   0.0,    0.0, -hz2);
				case (int)eAxisPosture.eLeftMiddle:   	return new Vector3(   0.0, -wy2,    0.0);
			}
			// Any refPoint outside the listed postures yields the zero vector, the same result as
			// the centre case, so callers cannot tell an unknown value from the centre.
			return new Vector3();
		}

		/// <summary>
		/// This method extracts the crosssection ref point and calculates the crosssection axis.
		/// </summary>
		/// <param name="refPoint">out refPoint. The crosssection ref point.</param>
		/// <param name="localAxisMatrix">out crosssectionAxis. The axis of the crosssection ref point.</param>
		/// <returns>True if extraction succeeded, otherwise false.</returns>
		public virtual bool GetCrosssectionInfo(out int refPoint, out Matrix34 localAxisMatrix)
		{
			refPoint = -1;
			localAxisMatrix = null;

			try
			{
				SolidBrick beam = Bough.Solids[0] as SolidBrick;
				if (beam != null)
				{
					// Search the crosssection nodal location in the brick element
					double fEps = 0.0001;

					Vector3 lCrossection = beam.Matrix.Origin;
					double hy2 = 0.5 * this.Width;
					double hz2 = 0.5 * this.Height;

					// Start by testing the simple cases, since the computer need not to evaluate angles
					// as in formulas between 2 vectors..	
					if (Util.NearEqual(lCrossection.y, 0.0, fEps) && Util.NearEqual(lCrossection.z, 0.0, fEps)) 
						refPoint = (int)eAxisPosture.eCenter;

					// The signs here are the reverse of those in GetCrosssectionCenterMovement, so
					// the origin found is the negated offset of the named posture.
					if (Util.NearEqual(lCrossection.y, -hy2, fEps) && Util.NearEqual(lCrossection.z, -hz2, fEps)) 
						refPoint = (int)eAxisPosture.eTopRight;
				
					if (Util.NearEqual(lCrossection.y, hy2, fEps) && Util.NearEqual(lCrossection.z, -hz2, fEps)) 
						refPoint = (int)eAxisPosture.eTopLeft;

					if (Util.NearEqual(lCrossection.y, hy2, fEps) && Util.NearEqual(lCrossection.z, hz2, fEps)) 
						refPoint = (int)eAxisPosture.eBottomRight;

					if (Util.NearEqual(lCrossection.y, -hy2, fEps) && Util.NearEqual(lCrossection.z, hz2, fEps)) 
						refPoint = (int)eAxisPosture.eBottomLeft;

					if (Util.NearEqual(lCrossection.y, 0.0, fEps) && Util.NearEqual(lCrossection.z, -hz2, fEps)) 
						refPoint = (int)eAxisPosture.eTopMiddle;
				
					if (Util.NearEqual(lCrossection.y, hy2, fEps) && Util.NearEqual(lCrossection.z, 0.0, fEps)) 
						refPoint = (int)eAxisPosture.eLeftMiddle;

					if (Util.NearEqual(lCrossection.y, 0.0, fEps) && Util.NearEqual(lCrossection.z, hz2, fEps)) 
						refPoint = (int)eAxisPosture.eBottomMiddle;

					if (Util.NearEqual(lCrossection.y, -hy2, fEps) && Util.NearEqual(lCrossection.z, 0.0, fEps)) 
						refPoint = (int)eAxisPosture.eRightMiddle;

					// The matrix is built from the measured origin even when no posture matched,
					// but the return value still reports failure in that case.
					localAxisMatrix = Matrix34.Translation(0.0, lCrossection.y, lCrossection.z);

					// Success means one of the nine postures matched; refPoint stays -1 otherwise.
					return refPoint >= 0;
				}
				else
					return false;
			}
			catch (System.Exception exc)
			{
				Logging.Log(this, exc.StackTrace);
				return false;
			}
		}
	#endregion

	#region public properties
		/// <summary>
		/// typ property of the class
		/// </summary>
		public int Typ
		{
			get
			{
				return subType;
			}
		}

		/// <summary>
		/// ncBasisbaum of the element
		/// </summary>
		public NcNode Bough
		{
			get
			{
				return mNode;
			}
			set
			{
				mNode = value;
			}
		}

		/// <summary>
		/// Test if the item has a curved axis
		/// </summary>
		public bool WithCurvedAxis
		{
			get
			{
				try
				{
					// No solids or no node counts as a straight axis, since the resulting
					// exception is turned into false.
					if (Bough.Solids[0] is SolidPolyAlongSpline)
						return true;
					return false;
				}
				catch
				{
					return false;
				}
			}
		}

		#region ICyDataItem properties
		public double Length
		{
			get
			{
				try
				{
					// A missing node or parameter makes this report 0.0 after logging, so a zero
					// length can also mean a read failure.
					return mNode.GetParaDouble("LX");
				}
				catch (System.Exception exc)
				{
					Logging.Log(this, exc.StackTrace);
					return 0.0;
				}
			}
			set
			{
				try
				{
					mNode.SetParaDouble("LX", value);
				}
				catch (System.Exception exc)
				{
					Logging.Log(this, exc.StackTrace);
				}
			}
		}

		public double Width
		{
			get
			{
				try
				{
					return mNode.GetParaDouble("WY");
				}
				catch (System.Exception exc)
				{
					Logging.Log(this, exc.StackTrace);
					return 0.0;
				}
			}
			set
			{
				try
				{
					mNode.SetParaDouble("WY", value);
				}
				catch (System.Exception exc)
				{
					Logging.Log(this, exc.StackTrace);
				}
			}
		}

		public double Height
		{
			get
			{
				try
				{
					return mNode.GetParaDouble("HZ");
				}
				catch (System.Exception exc)
				{
					Logging.Log(this, exc.StackTrace);
					return 0.0;
				}
			}
			set
			{
				try
				{
					mNode.SetParaDouble("HZ", value);
				}
				catch (System.Exception exc)
				{
					Logging.Log(this, exc.StackTrace);
				}
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strTransmitName", AssignablePropertyType.Name)]
		public string Name
		{
			get
			{
				try
				{
					return mNode.Name;
				}
				catch (System.Exception exc)
				{
					Logging.Log(this, exc.StackTrace);
					return "";
				}
			}
			set
			{
				try
				{
					mNode.Name = value;
				}
				catch (System.Exception exc)
				{
					Logging.Log(this, exc.StackTrace);
				}
			}
		}

		public void SetComment(string value, bool useInList)
		{
			try
			{
				mNode.Attributes.SetValue("WoodListComment", value, useInList);
			}
			catch (System.Exception exc)
			{
				Logging.Log(this, exc.StackTrace);
			}
		}

		public bool GetComment(ref string comment, ref bool useInList)
		{
			try
			{
				return mNode.Attributes.GetValue("WoodListComment", ref comment, ref useInList);
			}
			catch (System.Exception exc)
			{
				Logging.Log(this, exc.StackTrace);
				// A failed read still returns true, and comment and useInList keep the values the
				// caller passed in.
				return true;
			}
		}

		/// <summary>
		/// The posture lives only in this object, not in the node, and it is not part of the copy
		/// helpers or the serialized data.
		/// </summary>
		public eAxisPosture AxisPosture
		{
			get
			{
				return mAxisPosture;
			}
			set
			{
				mAxisPosture = value;
			}
		}
		#endregion
	#endregion
	}
}
