using System;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;


namespace Torvolio.PlugIns.DxfImport
{
	/// <summary>
	/// The properties for a DXF drawing.
	/// </summary>
	[Serializable]
	public class AcadDrawingProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region public methods
		/// <summary>
		///  The <see cref="AcadDrawingProperties"/> constructor.
		/// </summary>
		/// <param name="importData"> The import data object. </param>
		public AcadDrawingProperties(AcadImportData importData)
			: base(typeof(BAcadDrawing), 0)
		{
			// Factors start at 1.0, so the drawing stays unscaled until ReadDefaults or
			// UpdateScaling changes them.
			m_ScaleX = 1.0;
			m_ScaleY = 1.0;
			m_ImportData = importData;
		}

		/// <summary>
		///  The <see cref="AcadDrawingProperties"/> constructor.
		/// </summary>
		/// <param name="source"> The source AcadPropDrawing object. </param>
		public AcadDrawingProperties(AcadDrawingProperties source)
			: base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source", "Trying to initialize a 'AcadDrawingProperties' object using a null reference.");
			}
			// ImportData is shared, not copied: the copy and the source refer to the same import
			// data object.
			source.CopyValuesTo(this);
		}

		/// <summary>
		///  The <see cref="AcadDrawingProperties"/> deserialization constructor.
		/// </summary>
		/// <param name="info"> The SerializationInfo to be used during object deserialization. </param>
		/// <param name="context"> The StreamingContext for the given serialized data stream. </param>
		protected AcadDrawingProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Keys must match GetObjectData exactly; renaming either side stops stored documents
			// from restoring their scaling and import data.
			m_ScaleX = info.GetDouble("ScaleX");
			m_ScaleY = info.GetDouble("ScaleY");
			m_ImportData = (AcadImportData)info.GetValue("importData", typeof(AcadImportData));
		}
		#endregion

		#region public properties
		/// <summary>
		///  Gets the x-scaling factor.
		/// </summary>
		[AssignablePropertyAttribute(typeof(ResourceHelper), "strScaleX", AssignablePropertyType.TransactionDouble)]
		public double ScaleX
		{
			get { return m_ScaleX; }
			set { m_ScaleX = value; }
		}
		/// <summary>
		///  Gets the y-scaling factor.
		/// </summary>
		[AssignablePropertyAttribute(typeof(ResourceHelper), "strScaleY", AssignablePropertyType.TransactionDouble)]
		public double ScaleY
		{
			get { return m_ScaleY; }
			set { m_ScaleY = value; }
		}

		/// <summary>
		///  Gets the import data.
		/// </summary>
		public AcadImportData ImportData
		{
			get { return m_ImportData; }
		}		
		#endregion


		#region overrides of CyDialogData
		/// <summary>
		/// Copies all the data values form this object into the destination object.
		/// </summary>
		/// <param name="destination"> The copy destination. </param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			// Copying onto itself would only reassign the same values, so it returns early.
			if (destination == this)
			{
				//no need to copy
				return;
			}

			// Only another AcadDrawingProperties can receive the values; any other CyDialogData
			// type throws.
			AcadDrawingProperties destProps = destination as AcadDrawingProperties;
			if (destProps == null)
			{
				throw new BaseArgumentException("Parameter 'destination' is not of type 'AcadDrawingProperties'!");
			}

			this.CopyValuesBase(destProps);
		}
		#endregion
		

		#region implementation of ICyDialogPageProvider
		/// <summary>
		/// Adds the dialog pages provided by this object to the <see cref="CyDialogPageArgs.PageContainer"/>
		/// using the <see cref="CyDialogPageArgs.ParentPageNode"/>.
		///
		/// Nodes added with no parent page will be added to the
		/// <see cref="CyDialogPageArgs.PageContainer"/> node (which is alway the root node).
		///
		/// <para>
		/// It the <see cref="CyDialogPageArgs.ParentPageNode"/> pointer is <c>null</c>
		/// the pages are always added to the root level, by adding them to the <see cref="CyDialogPageArgs.PageContainer"/>
		/// node.
		/// </para>
		/// </summary>
		/// <param name="args"> An initialized <c>CyDialogPageArgs</c> object. </param>
		/// <returns>
		/// <c>True</c> if any pages have been added
		/// (it does not normally guarantee that any pages HAVE BEEN added),
		/// otherwise <c>false</c>.
		/// </returns>
		/// <remarks>
		/// Whether any pages are added or not, the return value should be ignored, as it is arbitrary.
		/// In most implementations it will mean success, if it attempts to add any page(s).
		/// In some others, it may mean failure, if -for whatever reason- it could not add any page.
		/// </remarks>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				//no error output is required, as this could occur when the user disables
				//all object properties
				return false;
			}

			AcadDrawingPropertiesPage propsPage = new AcadDrawingPropertiesPage();

			propsPage.ListImage = ResourceHelper.LoadBitmap("imgDwg32");
			propsPage.TreeImage = ResourceHelper.LoadBitmap("imgDwg16");

			// Binding the page to this object makes the page's edits land in ScaleX and ScaleY
			// here.
			propsPage.SetDataReference(this);

			// Without a parent node the page goes to the root level of the container.
			if (args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(propsPage);
			}
			else
			{
				args.PageContainer.PageNodes.Add(propsPage);
			}
			
			return true;
		}
		#endregion
		
		#region implementation of ICyDialogDefaultsProvider
		/// <summary>
		///  Reads the defaults from the registry.
		/// </summary>
		/// <param name="eventArgs"> The <see cref="CyDialogDefaultsEventArgs"/>. </param>
		/// <returns> <c>True</c> on success, otherwise <c>false</c>. </returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory catProperties = eventArgs.ConfigCategory;
			if (catProperties == null)
			{
				return false;
			}

			// A missing option, or one without a value, leaves the current factor unchanged, which
			// is 1.0 for a fresh object.
			CyConfigOption opt = catProperties.Options["ScaleX"];
			if ((opt != null) && (opt.Value != null))
			{
				// The cast unboxes, so a stored value that is not a double throws
				// InvalidCastException.
				m_ScaleX = (double)opt.Value;
			}

			opt = catProperties.Options["ScaleY"];
			if ((opt != null) && (opt.Value != null))
			{
				m_ScaleY = (double)opt.Value;
			}

			return true;
		}

		/// <summary>
		///  Writes the defaults to the registry.
		/// </summary>
		/// <param name="eventArgs"> The <see cref="CyDialogDefaultsEventArgs"/>. </param>
		/// <returns> <c>True</c> on success, otherwise <c>false</c>. </returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory catProperties = eventArgs.ConfigCategory;
			if (catProperties == null)
			{
				return false;
			}

			CyConfigOption opt;
			
			// Each factor is written separately; an option that comes back null is skipped without
			// failing the call.
			opt = catProperties.Options["ScaleX", true];
			if (opt != null)
			{
				opt.Value = m_ScaleX;
			}

			opt = catProperties.Options["ScaleY", true];
			if (opt != null)
			{
				opt.Value = m_ScaleY;
			}
									
			// The result reflects whether the configuration could be persisted, not whether the
			// options were set.
			return catProperties.Configuration.PersistChanges();
		}
		#endregion
		

		#region overrides of BObject
		/// <summary>
		///  Creates an identical copy of this <see cref="AcadDrawingProperties"/> instance.
		/// </summary>
		/// <returns>
		///  An identical copy of this <see cref="AcadDrawingProperties"/> instance.
		/// </returns>
		/// <seealso cref="CompareTo"/>
		/// <seealso cref="Equals(object)"/>
		public override object Clone()
		{
			return new AcadDrawingProperties(this);
		}

		/// <summary>
		/// Disposes of the resources, other than memory, used by
		/// a <see cref="BObject"/> instance.
		/// <para>
		/// This method is required by <c>IDisposable</c> interface.
		/// </para>
		/// </summary>
		/// <param name="disposing"> <c>False</c> if called from a destructor. </param>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (!m_IsDisposed)
				{
					m_IsDisposed = true;
				}
			}
			finally
			{
				// Always call Dispose of the base type please
				base.Dispose(disposing);
			}
		}
		#endregion
		
		#region overrides & implementation of ISerializable
		/// <summary>
		/// Populates a <see cref="System.Runtime.Serialization.SerializationInfo"/> object
		/// with the data required serialize this <c>AcadDrawingProperties</c>.
		/// <para>
		/// This method is required by <see cref="System.Runtime.Serialization.ISerializable"/> interface.
		/// </para>
		/// </summary>
		/// <param name="info"> The <see cref="System.Runtime.Serialization.SerializationInfo"/> to populate with data. </param>
		/// <param name="context">
		/// The <see cref="System.Runtime.Serialization.StreamingContext"/> for this serialization.
		/// </param>
		/// <remarks>
		/// The serialization engine will automatically call the deserialization constructor
		/// of this class.
		/// </remarks>>
		/// <seealso cref="AcadDrawingProperties(SerializationInfo, StreamingContext)"
		///   >deserialization constructor</seealso>
		public override void GetObjectData(
			SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("ScaleX", m_ScaleX);
			info.AddValue("ScaleY", m_ScaleY);
			info.AddValue("importData", m_ImportData);
		}
		#endregion

		/// <summary>
		///  Updates the scaling factor to reflect the background scaling.
		/// </summary>
		/// <param name="width"> The expected extents in x-direction in m. </param>
		/// <param name="height"> The expected extents in y-direction in m. </param>
		public void UpdateScaling(double width, double height)
		{
			// Scaling is only recomputed when this object belongs to a symbol that holds objects
			// with a non-empty bounding box; otherwise the factors stay as they are.
			BSymbol symbol = Parent as BSymbol;

			if ((symbol != null) && (symbol.V2DObjects != null))
			{
				V2DBoundingBox bbox = symbol.V2DObjects.GetBoundingBox();
				if (!bbox.IsEmpty)
				{
					// Factor is target extent over drawing extent, e.g. width 0.2 m over a box 400
					// wide gives ScaleX 0.0005.
					m_ScaleX = width / bbox.Width;
					m_ScaleY = height / bbox.Height;
					// Lets an open dialog page show the recomputed factors.
					FireUpdateDialog(null);
				}
			}
		}

		#region private methods
		/// <summary>
		///  Copies the values of this object to the destination class.
		/// </summary>
		/// <param name="destObject"> The destination object. </param>
		private void CopyValuesBase(AcadDrawingProperties destObject)
		{
			destObject.m_ScaleX = m_ScaleX;
			destObject.m_ScaleY = m_ScaleY;
			// A reference assignment, so the destination shares this import data instance.
			destObject.m_ImportData = m_ImportData;
		}
		#endregion

		#region private member variables
		private double m_ScaleX;
		private double m_ScaleY;
		private AcadImportData m_ImportData;
		private bool m_IsDisposed;
		#endregion
	}
}
