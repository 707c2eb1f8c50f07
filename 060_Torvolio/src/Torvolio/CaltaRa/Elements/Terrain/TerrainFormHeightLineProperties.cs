using System;
using System.Runtime.Serialization;
using System.Resources;
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;

using Torvolio.CaltaRa;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	#region CLASS TerrainFormHeightLineProperties

	/// <summary>
	/// Provides Properties of the <see cref="TerrainFormHeightLine"/>'.
	/// </summary>
	[Serializable]
	public class TerrainFormHeightLineProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region Variables
        /// <summary>
        /// The control points are owned by this instance; every constructor and copy creates new
        /// Vector3 objects so they are never shared.
        /// </summary>
        private Vector3List m_Points = null;
		private int m_iSegments;
		private LineProperties m_LineProps;

		#endregion //Variables

		#region Constructors
		/// <summary>
		/// Initializes a TerrainFormHeightLineProperties instance.
		/// </summary>
		public TerrainFormHeightLineProperties( Vector3List newPoints): 
		base( typeof(TerrainFormHeightLine), 0)
		{
            // Throws on a null list. The list is cloned here, but whether the points themselves
            // are copied depends on Vector3List.Clone.
            this.m_Points = (Vector3List)(newPoints.Clone());
			// Defaults used until ReadDefaults runs; it falls back to the same 10 segments.
			this.m_iSegments = 10;
			this.m_LineProps = new LineProperties(LineProperties.Default);
		}

		/// <summary>
		/// Initializes a TerrainFormHeightLineProperties instance using another TerrainFormHeightLineProperties instance.
		/// </summary>
		/// <param name="source">The TerrainFormHeightLineProperties instance to use.</param>
		public TerrainFormHeightLineProperties(TerrainFormHeightLineProperties source): base(source)
		{
			if(source == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("source", "Trying to initialize a 'TerrainFormHeightLineProperties' object using a null reference.");
            this.m_Points = new Vector3List();
            foreach(Vector3 v in source.m_Points)
            {
                this.m_Points.Add(new Vector3(v));
            }
			this.m_iSegments			= source.m_iSegments;
			this.m_LineProps			= new LineProperties(source.m_LineProps);
		}

		#region Serialization
		/// <summary>
		/// Initializes a TerrainFormHeightLineProperties instance.
		/// </summary>
		/// <param name="info">The SerializationInfo to use.</param>
		/// <param name="context">The StreamingContext to use.</param>
		protected TerrainFormHeightLineProperties( SerializationInfo info, StreamingContext context): base( info, context)
		{
            // Segments read here is used as the interpolation step count for HeightPoints.
            this.m_Points	= (Vector3List)info.GetValue("Points", typeof(Vector3List));
			this.m_iSegments				= (int)info.GetValue("Segments", typeof(int));
			this.m_LineProps			= (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
		}
		#endregion //Serialization
		#endregion //Constructors

		#region NESTED INTERFACE IMPLEMENTATIONS

		#region BaseProperties Overrides
		/// <summary>
		/// Copies all properites of this instance to another one destinated by the passed reference to 'CyDialogData'.
		/// </summary>
		/// <param name="destination">The destination' <see cref="CyDialogData"/> to reveice all properties.</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if(destination == null)
				throw( new Torvolio.PrilaZo.BaseArgumentNullException("destination"));
			if(destination == this)
				return;

			TerrainFormHeightLineProperties data = destination as TerrainFormHeightLineProperties;
			if(data == null)
				throw( new Torvolio.PrilaZo.BaseArgumentException("Parameter has not type 'TerrainFormHeightLineProperties'.","destination"));

			base.CopyValuesTo( destination);
            // The destination gets a new list of copied points, so later edits on either side do
            // not affect the other.
            data.m_Points = new Vector3List();
            foreach(Vector3 v in this.m_Points)
            {
                data.m_Points.Add(new Vector3(v));
            }
			data.m_iSegments	= this.m_iSegments;
			// The line style is copied into the destination's existing LineProperties instance.
			this.m_LineProps.CopyValuesTo( data.m_LineProps);
		}
		#endregion //BaseProperties Overrides

		#region ICyDialogPageProvider Members
		/// <summary>
		/// Adds the pages.
		/// </summary>
		/// <param name="args">The args.</param>
		/// <returns></returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs ae_args = new AddDialogPagesEventArgs(args);
			this.FireAddingDialogPages(ae_args);

			this.FireAddedDialogPages(ae_args);

			return true;
		}
		#endregion //ICyDialogPageProvider Members

		#region ICyDialogDefaultsProvider Members
		/// <summary>
		/// Reads the defaults.
		/// </summary>
		/// <param name="eventArgs">The event args.</param>
		/// <returns></returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool ok = true;

			// Get the key section
			CyConfigCategory key = eventArgs.ConfigCategory;
			if(key != null)
			{
				CyConfigOption opt;
				// A missing option resets the segment count to 10 rather than keeping the current
				// value.
				opt = key.Options["Segments"];
                if (opt != null && opt.Value != null)
                    this.m_iSegments = (int)opt.Value;
                else
					this.m_iSegments = 10;

				// Read line style defaults
				this.m_LineProps.ReadDefaults( eventArgs);
			}
			else
			{
				ok = false;
			}
			return ok;
		}

		/// <summary>
		/// Writes the defaults.
		/// </summary>
		/// <param name="eventArgs">The event args.</param>
		/// <returns></returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Get the key notification section
			CyConfigCategory key = eventArgs.ConfigCategory;
			if(key == null)
				return false;

			// write all other properties
			CyConfigOption opt;

			// The second index argument creates the option if needed; the point list is never
			// stored as a default.
			opt = key.Options["Segments",true];
			if(opt != null)
				opt.Value = this.m_iSegments;

			// write line style defaults
			this.m_LineProps.WriteDefaults( eventArgs);


			// Values take effect in storage only once the configuration persists them; failure is
			// returned as false.
			return ((CyConfigBase)key).Configuration.PersistChanges();
		}
		#endregion //ICyDialogDefaultsProvider Members

		#endregion NESTED INTERFACE IMPLEMENTATIONS


		#region OBJECTBASE MODIFICATION SUPPORT
		/// <summary>
		/// Creates a copy of the <see cref="AECProperties"/> instance.
		/// </summary>
		/// <returns>A copy of the 'TerrainFormHeightLineProperties' instance.</returns>
		public override object Clone()
		{
			return new TerrainFormHeightLineProperties(this);
		}
		#endregion OBJECTBASE MODIFICATION SUPPORT


		#region ISerializable Members
		/// <summary>
		/// Called if this instance should be serialized.
		/// </summary>
		/// <param name="info">The SerializationInfo to use.</param>
		/// <param name="context">The StreamingContext to use.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Points", this.m_Points);
			info.AddValue("Segments", this.m_iSegments);
			info.AddValue("LineProps", this.m_LineProps);
		}
		#endregion


		#region Properties

		/// <summary>
		/// Gets the control points.
		/// </summary>
		public Vector3List Points
		{
			// The live list is returned, so callers such as Move and Reshape edit the control
			// points directly.
			get { return this.m_Points; }
		}

		/// <summary>
		/// Number of segments
		/// </summary>
		public int Segments
		{
			get { return this.m_iSegments;}
			// Must stay above zero for HeightPoints to produce vertices.
			set { this.m_iSegments = value;}
		}
		/// <summary>
		/// Gets the line style.
		/// </summary>
		public LineProperties LineProps
		{
			get {return this.m_LineProps;}
		}
		#endregion Properties
	}
	#endregion CLASS TerrainFormHeightLineProperties
}
