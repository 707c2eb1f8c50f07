/*
 * Holds a document's terrain: its estates, one terrain object, and lists of terrain elements,
 * shapers and areas. Each list is saved as a list of object Guids and, after loading, rebuilt by
 * looking those Guids up in the Document in OnReconstructReferences. ValidateLoadedTerrain then
 * makes sure a terrain object exists and moves every estate into that object's foil. The node is
 * fixed in place: moves, rotations, mirrors and transforms do nothing, and its level is always 0.
 */
using System;
using System.Xml.Xsl;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CySolid;
using Torvolio.CyVisu;
using Torvolio.CyGUI;
using Torvolio.CyCatalog;

using Torvolio.CyCore;
using Torvolio.CyCore.Views;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Serialization;

namespace Torvolio.CaltaRa.Model
{
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Stair;
    using Torvolio.CaltaRa.Elements.Wall;
    using Torvolio.CaltaRa.Elements.Terrain;
    using Torvolio.CaltaRa.Collections;

	[Serializable]
	public class BTerrain : AECModelNode
	{
		#region Variables
			/// <summary>
			/// Each live list below is paired with a Guid list. Only the Guid lists are written to
			/// the stream, and the live lists are rebuilt from them after loading.
			/// </summary>
			private EstateList estates = null;
			private GuidCollList estateGuids = null;
			private BaseTerrain terrainObject = null;
			private Guid terrainObjectGuid = Guid.Empty;
			private BaseTerrainElementList terrainElements = null;
			private GuidCollList terrainElementGuids = null;
			private BaseTerrainShaperList terrainShapers = null;
			private GuidCollList terrainShaperGuids = null;
			private BaseTerrainAreaList terrainAreas = null;
			private GuidCollList terrainAreaGuids = null;
		#endregion

		#region Construction

		/// <summary>
		/// A new terrain gets its TerrainProperties (read back through Props) and empty lists. It
		/// has no terrain object until one is assigned or ValidateLoadedTerrain creates one.
		/// </summary>
		public BTerrain ( CyCore.Document doc, IAECModelNode parentNode )
			: base ( doc, parentNode )
		{
			Properties.Add ( new TerrainProperties () );

			this.estates = new EstateList ();
			this.terrainElements = new BaseTerrainElementList ();
			this.terrainShapers = new BaseTerrainShaperList ();
			this.terrainAreas = new BaseTerrainAreaList ();
		}

		/// <summary>
		/// The Guid lists stay null here; GetObjectData creates them when it needs them. The
		/// terrain object is cloned, and a null source object gives a null copy.
		/// </summary>
		public BTerrain ( BTerrain source )
			: base ( source )
		{
			this.estates = source.estates.Copy ();
			this.terrainElements = source.terrainElements.Copy ();
			this.terrainShapers = source.terrainShapers.Copy ();
			this.terrainObject = source.terrainObject == null ? null : source.terrainObject.Clone() as BaseTerrain;
			this.terrainAreas = source.terrainAreas.Copy ();
		}

		/// <summary>
		/// Only Guids are read here, so every live list is null until OnReconstructReferences fills
		/// it.
		/// </summary>
		protected BTerrain ( SerializationInfo b, StreamingContext c )
			: base ( b, c )
		{
			this.estateGuids = (GuidCollList)b.GetValue ( "EstateGuids",
				typeof ( GuidCollList ) );

			this.terrainObjectGuid = (Guid)b.GetValue ( "TerrainObjectGuid",
				typeof ( Guid ) );

			this.terrainElementGuids = (GuidCollList)b.GetValue( "TerrainElementGuids",
				typeof ( GuidCollList ) );

			this.terrainShaperGuids = (GuidCollList)b.GetValue( "TerrainShaperGuids",
				typeof ( GuidCollList ) );

            // Area Guids are read only when DocumentLoader.CheckFileVersion accepts version 0, 6.
            // If that check fails or the read throws, the field stays null, and
            // OnReconstructReferences then treats it as an empty list.
            terrainAreaGuids = null;

            try
            {
                if (DocumentLoader.CheckFileVersion(c, 0, 6))
                {
                    this.terrainAreaGuids = (GuidCollList)b.GetValue("TerrainAreaGuids",
                        typeof(GuidCollList));
                }
            }
            catch
            { }
		}

		#endregion

		#region AECModelNode Overrides

		/// <summary>
		/// The terrain ignores Move, Rotate, both Mirror overloads and Transform.
		/// </summary>
		public override void Move (
			Vector3 translation,
			bool createUndoEntry )
		{}

		public override void Rotate (
			Vector3 center,
			Vector3 axis,
			double angle,
			bool createUndoEntry ) 
		{}

		public override void Mirror(
			Vector3 center,
			Vector3 axis,
			bool createUndoEntry )
		{}

		public override void Mirror(
			Plane plane,
			bool createUndoEntry )
		{}

		public override void Transform (
			Matrix4 matrix,
			bool createUndoEntry )
		{}

        /// <summary>
        /// Returns false for every kind of modification.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            return false;
        }

		/// <summary>
		/// Unlike Clone, the undo copy gets no new objectGuid.
		/// </summary>
		public override object CloneUndo()
		{
			return new BTerrain ( this );
		}

		public override double Level
		{ get { return 0; } }

		#endregion

		#region ISerializable Implementation

		public override void GetObjectData(
			SerializationInfo info,
			StreamingContext context )
		{
			// Each Guid list is cleared and refilled from its live list at save time, so only
			// current members are written, in list order.
			base.GetObjectData(info,context);

			// estates.
			if( this.estateGuids == null )
				this.estateGuids = new GuidCollList ();
			this.estateGuids.Clear ();
			foreach ( BEstate estate in this.estates )
				this.estateGuids.Add ( estate.ObjectGuid );
			info.AddValue ( "EstateGuids", this.estateGuids );

			// terrain.
			this.terrainObjectGuid = this.terrainObject.ObjectGuid;
			info.AddValue ( "TerrainObjectGuid", this.terrainObjectGuid );

			// terrain elements.
			if ( this.terrainElementGuids == null )
				this.terrainElementGuids = new GuidCollList ();
			this.terrainElementGuids.Clear();
			foreach ( BaseTerrainElement el in this.terrainElements )
				this.terrainElementGuids.Add ( el.ObjectGuid );
			info.AddValue ( "TerrainElementGuids", this.terrainElementGuids );

			// terrain shaper.
			if ( this.terrainShaperGuids == null )
				this.terrainShaperGuids = new GuidCollList ();
			this.terrainShaperGuids.Clear ();
			foreach ( BaseTerrainShaper el in this.terrainShapers )
				this.terrainShaperGuids.Add ( el.ObjectGuid  );
			info.AddValue ( "TerrainShaperGuids", this.terrainShaperGuids );

			// terrain areas.
            if (this.terrainAreaGuids == null)
                this.terrainAreaGuids = new GuidCollList();
            this.terrainAreaGuids.Clear ();
            foreach (BaseTerrainArea ta in this.terrainAreas)
                this.terrainAreaGuids.Add(ta.ObjectGuid);
            info.AddValue("TerrainAreaGuids", this.terrainAreaGuids);
		}

		public override object Clone()
		{
			BTerrain clone = new BTerrain ( this );
			// A fresh identity keeps the clone from colliding with the source when Guids are
			// looked up in the Document.
			clone.objectGuid = Guid.NewGuid ();
			return clone;
		}

		#endregion

		#region Loader

		/// <summary>
		/// OnReconstructReferences.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences ();

			// estates.
			if ( this.estates == null )
				this.estates = new EstateList ();
			// Guids that resolve to nothing or to an object of the wrong type are skipped, and an
			// object already in the list is not added a second time.
			foreach ( Guid guid in this.estateGuids )
			{
				BaseObject obj = Document.FindBaseObjectByGuid ( guid ) as BaseObject;
				if ( obj is BEstate &&
					 this.estates.Contains (obj as BEstate) == false )
					this.estates.Add ( obj as BEstate );
			}

			// terrain.
			this.terrainObject = Document.FindBaseObjectByGuid ( this.terrainObjectGuid ) as BaseTerrain;

			// terrain elements.
			if ( this.terrainElements == null )
				this.terrainElements = new BaseTerrainElementList ();
			foreach ( Guid g in this.terrainElementGuids ) {
				BaseObject o = Document.FindBaseObjectByGuid ( g ) as BaseObject;
				if ( o is BaseTerrainElement && this.terrainElements.Contains ( o as BaseTerrainElement ) == false )
					this.terrainElements.Add ( o as BaseTerrainElement );
			}

			// terrain shaper.
			if ( this.terrainShapers == null )
				this.terrainShapers = new BaseTerrainShaperList ();
			foreach ( Guid g in this.terrainShaperGuids ) {
				BaseObject o = Document.FindBaseObjectByGuid ( g ) as BaseObject;
				if ( o is BaseTerrainShaper && this.terrainShapers.Contains ( o as BaseTerrainShaper ) == false )
					this.terrainShapers.Add ( o as BaseTerrainShaper );
			}

			// terrain areas.
            if (this.terrainAreas == null)
                this.terrainAreas = new Torvolio.CaltaRa.Elements.Terrain.BaseTerrainAreaList();
            if (this.terrainAreaGuids == null)
                this.terrainAreaGuids = new GuidCollList();

            foreach (Guid g in this.terrainAreaGuids)
            {
                BaseObject o = Document.FindBaseObjectByGuid(g) as BaseObject;
                if (o is BaseTerrainArea && this.terrainAreas.Contains(o as BaseTerrainArea) == false)
                    this.terrainAreas.Add(o as BaseTerrainArea);
            }
		}

		#endregion

        #region Visualisation

        public override void Insert2DRep(ViewMan2D viewMan)
        {}

        public override void Insert3DRep(ViewMan3D viewMan)
        {}

        #endregion // Visualization

        #region public methods

        /// <summary>
        /// After opening a Document the terrain has to points to created foils via this method.
        /// </summary>
        public void ValidateLoadedTerrain()
        {
            // Works on the environment's terrain object but walks this node's estates. If there is
            // no environment or no terrain, the method does nothing.
            var env = AECManager.GetEnvironment(Document);
            if (env == null || env.Terrain == null)
                return;

            BFoil shell = null;
            
            if (env.Terrain.TerrainObject == null)
            {
                // The base properties registered for BaseTerrain are used when available,
                // otherwise defaults. The new terrain object is inserted into the document's
                // FoilShell.
                var baseTerrainProp = Application.BaseProps.FindBaseProperties(typeof(BaseTerrain), 0) as BaseTerrainProperties;

                if (baseTerrainProp == null)
                    baseTerrainProp = new BaseTerrainProperties();
                env.Terrain.TerrainObject = new BaseTerrain(objectDocument, baseTerrainProp);
                objectDocument.Insert(env.Terrain.TerrainObject as BaseObject, objectDocument.FoilShell, default(CyCore.Document.UndoMode));
            }

            shell = (env.Terrain.TerrainObject as BaseObject).Foil;

            // Estates already in the terrain object's foil are left alone. Others are removed from
            // their current foil and, if the terrain object has a foil, added to it.
            foreach (BEstate estate in this.Estates)
            {
                if (estate.Foil != shell)
                {
                    if (estate.Foil != null)
                        (estate.Foil as CyCore.BGroup).RemoveBaseObject(estate);
                    if (shell != null)
                        (shell as CyCore.BGroup).AddBaseObject(estate);
                }
            }
        }

        #endregion // public methods


        public TerrainProperties Props
		{ get { return (TerrainProperties)this.Properties.GetTypedObject(typeof(TerrainProperties)); } }

        public enum TerrainOp
        {
            Add, Replace, Insert,
            // The callers name these; each has its own value.
            Combine, CutAway, Graded, OrReplace, topOpReplace,
        }

		public EstateList Estates
		{ get { return this.estates; } }

		public BaseTerrain TerrainObject
		{ 
			get { return this.terrainObject; } 
			set { this.terrainObject = value; } 
		}

		public BaseTerrainElementList TerrainElements
		{ get { return this.terrainElements; } }

		public BaseTerrainShaperList TerrainShaper
		{ get { return this.terrainShapers; } }

        public BaseTerrainAreaList TerrainAreas
        { get { return terrainAreas; } }

        /// <summary>
        /// Working-plane height of the FoilShell plus BaseHeight; for example, plane z 2.0 and
        /// BaseHeight 0.5 give 2.5. Without a document or FoilShell the result is 0.
        /// </summary>
        public double TopLevel
        {
            get
            {
                if (Document != null && Document.FoilShell != null)
                    return Document.FoilShell.WorkingPlane.PlanePoint.z + this.Props.BaseHeight;
                return 0;
            }
        }
	}
}
