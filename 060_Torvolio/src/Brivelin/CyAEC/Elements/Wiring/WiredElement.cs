using System;
using System.Runtime.Serialization;
using System.Collections.Generic;
using Brivelin.CyCore;

using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Properties;

using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;

using Brivelin.BridaRen;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;

namespace Brivelin.CyAEC.Elements.Wiring
{
	/// <summary>
	/// Defines the base class of the AEC wired element.
	/// </summary>
	[
	Serializable,
	ClassVersionAttribute( ObjectVersion )
	]
	public abstract class WiredElement : AECElement, IWiredElement
	{

		#region class constants

		private const Int32 ObjectVersion = 10;

		#endregion class constants


		#region class members

		/// <summary>
		/// The wires of the element.
		/// </summary>
		private readonly List<BaseWire> objectWires;

		/// <summary>
		/// The wired elements of the element.
		/// </summary>
		private readonly List<WiredElement> objectWiredElements = new List<WiredElement>();

		/// <summary>
		/// The GUIDs of wires to rebuild the object references.
		/// </summary>
		private GuidCollList objectReconstructedWires;

		/// <summary>
		/// The GUIDs of wired elements to rebuild the object references.
		/// </summary>
		private GuidCollList objectReconstructedWiredElements;

		#endregion class members

		#region constructors
		/// <summary>
		/// Initializes a new instance of the <c>WiredElement</c> object.
		/// </summary>
		/// <param name="objectDocument">
		/// The document of the object.
		/// </param>
		protected WiredElement( Document objectDocument )
			: base( objectDocument )
		{
			base.ObjectVersion = WiredElement.ObjectVersion;
			objectWires = new List<BaseWire>();
		} // constructor

		/// <summary>
		/// Initializes a new instance of the <c>WiredElement</c> object.
		/// </summary>
		/// <param name="source">
		/// Source to use.
		/// </param>
		protected WiredElement( WiredElement source )
			: base( source )
		{
			// The copy starts without wires of its own; they are created when it is linked. Its
			// wired-element list starts empty.
			objectWires = new List<BaseWire>( source.objectWires.Count );
		} // constructor

		/// <summary>
		/// The undo copy keeps the source's wires, so the element restored by undo owns them again.
		/// </summary>
		public override object CloneUndo()
		{
			WiredElement clone = ( WiredElement )base.CloneUndo();
			clone.objectWires.AddRange( objectWires );
			return clone;
		}

		/// <summary>
		/// Initializes a new instance of the <c>WiredElement</c> object.
		/// </summary>
		/// <param name="info">
		/// The serialize info to use.
		/// </param>
		/// <param name="context">
		/// The streaming context to use.
		/// </param>
		/// <exception cref="System.ArgumentNullException">
		/// <c>info</c> has a null value.
		/// </exception>
		protected WiredElement( SerializationInfo info, StreamingContext context )
			: base( info, context )
		{
			// Wires and elements are resolved from these GUIDs in OnReconstructReferences, after
			// every object has been loaded.
			objectWires = new List<BaseWire>();
			objectReconstructedWires = ( GuidCollList )info.GetValue( "Wires", typeof( GuidCollList ) );
			objectReconstructedWiredElements = ( GuidCollList )info.GetValue( "WiredElements", typeof( GuidCollList ) );
		} // constructor

		#endregion constructors


		#region public properties

		/// <summary>
		/// Gets the wires of the element.
		/// </summary>
		public List<BaseWire> Wires { get { return objectWires; } } // Wires

		/// <summary>
		/// Gets the wired elements of the element.
		/// </summary>
		public List<WiredElement> WiredElements { get { return objectWiredElements; } } // WiredElements

		#endregion public properties


		#region public methods

		/// <summary>
		/// Adds a wired element to the element.
		/// It links into the children collection.
		/// </summary>
		/// <param name="wiredElement">
		/// The wired element to insert.
		/// Must be of type <c>IWiredElement</c>.
		/// </param>
		/// <param name="addReference">
		/// <c>True</c> to add a reference for the object, otherwise <c>false</c>.
		/// </param>
		/// <returns>
		/// The index of the added wired element.
		/// </returns>
		/// <exception cref="BaseArgumentNullException">
		/// <c>wiredElement</c> has a null value.
		/// </exception>
		/// <exception cref="BaseArgumentException">
		/// Parameter <c>wiredElement</c> is not of type <c>IWiredElement</c>.
		/// </exception>
		public virtual Int32 AddWiredElement
		(
			IWiredElement wiredElement,
			Boolean addReference
		)
		{
			WiredElement w;

			if ( wiredElement == null )
				throw new BaseArgumentNullException( "wiredElement" );
			w = wiredElement as WiredElement;
			if ( w == null )
				throw new BaseArgumentException( "Parameter 'wiredElement' is not of type 'WiredElement'." );
			// Duplicates are rejected with -1, and in that case no wiring or reference work is
			// done.
			if ( objectWiredElements.IndexOf( w ) >= 0 )
				return -1;
			objectWiredElements.Add( w );
			Int32 index = objectWiredElements.Count - 1;
			// update wiring
			ConnectWiredElement( w );
			// add reference
			if ( addReference && !HasReferenceTo( wiredElement as BaseObject ) )
				AddReferenceTo( wiredElement as BaseObject );

			return index;
		} // AddWiredElement

		/// <summary>
		/// Removes a wired element from the element.
		/// </summary>
		/// <param name="wiredElement">
		/// Element to remove.
		/// Must be of type <c>IWiredElement</c>.
		/// </param>
		/// <param name="removeReference">
		/// True to remove the reference with the object.
		/// </param>
		/// <exception cref="BaseArgumentNullException">
		/// <c>wiredElement</c> has a null value.
		/// </exception>
		/// <exception cref="BaseArgumentException">
		/// Parameter <c>wiredElement</c> is not of type <c>IWiredElement</c>.
		/// </exception>
		public virtual void RemoveWiredElement
		(
			IWiredElement wiredElement,
			Boolean removeReference
		)
		{
			WiredElement w;

			if ( wiredElement == null )
				throw new BaseArgumentNullException( "wiredElement" );
			w = wiredElement as WiredElement;
			if ( w == null )
				throw new BaseArgumentException( "Parameter 'wiredElement' is not of type 'WiredElement'." );
			// The wire is disconnected even if the element is not in the list, so a leftover wire
			// to it is still deleted.
			DisconnectWiredElement( w );
			if ( objectWiredElements.IndexOf( w ) < 0 )
				return;
			objectWiredElements.Remove( w );
			// remove reference
			if ( removeReference && HasReferenceTo( wiredElement as BaseObject ) )
				RemoveReferenceTo( wiredElement as BaseObject );
		} // RemoveWiredElement

		/// <summary>
		/// Removes all wired element of the object.
		/// </summary>
		public virtual void RemoveWiredElements()
		{
			// All wires go first; then the references to every listed element are dropped before
			// the list is emptied.
			DisconnectWiredElement( null );
			foreach ( WiredElement w in objectWiredElements )
			{
				if ( HasReferenceTo( w ) )
					RemoveReferenceTo( w );
			} // foreach
			objectWiredElements.Clear();
		} // RemoveWiredElements

		/// <summary>
		/// Gets the position of the element for the connection.
		/// </summary>
		/// <param name="targetPos">
		/// Target position to use.
		/// </param>
		/// <returns>
		/// The position of the element for the connection.
		/// </returns>
		public virtual Vector3 GetWirePos( Vector3 targetPos )
		{
			// By default the connection point is the element's translation, tagged as its center,
			// and the target position is ignored.
			Vector3 v = transformation.ExtractTranslate();
			v.Tag = WirePosType.Center;
			return v;
		} // GetWirePos

		/// <summary>
		/// Updates the wiring.
		/// </summary>
		/// <param name="wiredElement">
		/// The wired element to use for updating.
		/// If the parameter has a <c>null</c> value all wired elements are used for updating.
		/// </param>
		public virtual void UpdateWiring( IWiredElement wiredElement )
		{
			// View updates are suspended during the rebuild and re-enabled only if this call was
			// the one that disabled them, so nested calls do not switch them back on early.
			Boolean viewManUpdate = ObjectDocument.DisableAllViewMans( ViewManUpdateFlags );

			try
			{
				// wiredElement == null -> update all wired elements
				if ( wiredElement == null )
				{
					foreach ( WiredElement w in objectWiredElements )
					{
						if ( w != null )
							ConnectWiredElement( w );
					} // foreach
					// Returning inside the try still runs the finally block that re-enables the
					// views.
					return;
				} // if
				ConnectWiredElement( wiredElement );
			} // try
			finally
			{
				if ( viewManUpdate )
					ObjectDocument.EnableAllViewMans( true );
			} // finally
		} // UpdateWiring

		/// <summary>
		/// Updates the specified wire reference.
		/// </summary>
		/// <param name="wireGuid">
		/// The wire GUID to use.
		/// </param>
		public void UpdateWireReference( Guid wireGuid )
		{
			foreach ( BaseWire wire in objectWires )
			{
				if ( wire.ObjectGuid.Equals( wireGuid ) )
				{
					// This swaps the listed wire for whichever object the document now holds under
					// that GUID.
					UpdateWireReference( wire, ObjectDocument.FindBaseObjectByGuid( wireGuid ) as BaseWire );
					return;
				} // if
			} // foreach
		} // UpdateWireReference

		/// <summary>
		/// Updates the specified wire reference.
		/// </summary>
		/// <param name="oldWireRef">
		/// The reference to wire for exchanging.
		/// </param>
		/// <param name="newWireRef">
		/// The new wire reference.
		/// </param>
		public void UpdateWireReference( BaseWire oldWireRef, BaseWire newWireRef )
		{
			int oldWireIndex;
			int newWireIndex;

			if ( oldWireRef == null || newWireRef == null )
				return;
			oldWireIndex = objectWires.IndexOf( oldWireRef );
			newWireIndex = objectWires.IndexOf( newWireRef );
			// Nothing is done if the old wire is not listed, or if the two wires are the same
			// entry.
			if ( oldWireIndex < 0 || oldWireIndex == newWireIndex )
				return;
			objectWires[oldWireIndex] = newWireRef;
		} // UpdateWireReference

		#endregion public methods


		#region public overrides

		/// <summary>
		/// Moves the element.
		/// </summary>
		/// <param name="translation">
		/// The translation to use.
		/// </param>
		/// <param name="createUndoEntry">
		/// True to create an undo entry.
		/// </param>
		/// <exception cref="BaseArgumentException">
		/// <c>translation</c> is a zero vector.
		/// </exception>
		public override void Move( Vector3 translation, Boolean createUndoEntry )
		{
			base.Move( translation, createUndoEntry );
			UpdateWiring( null );
		} // Move

		/// <summary>
		/// Rotates the element.
		/// </summary>
		/// <param name="center">
		/// The center of rotation.
		/// </param>
		/// <param name="axis">
		/// The axis of rotation.
		/// </param>
		/// <param name="angle">
		/// The angle of rotation.
		/// </param>
		/// <param name="createUndoEntry">
		/// True to create an undo entry.
		/// </param>
		/// <exception cref="BaseArgumentException">
		/// <c>axis</c> is a zero vector.
		/// </exception>
		public override void Rotate( Vector3 center, Vector3 axis, Double angle, Boolean createUndoEntry )
		{
			base.Rotate( center, axis, angle, createUndoEntry );
			UpdateWiring( null );
		} // Rotate

		/// <summary>
		/// Transforms the element.
		/// </summary>
		/// <param name="matrix">
		/// The transformation matrix to use.
		/// </param>
		/// <param name="createUndoEntry">
		/// True to create an undo entry.
		/// </param>
		public override void Transform( Matrix4 matrix, Boolean createUndoEntry )
		{
			base.Transform( matrix, createUndoEntry );
			UpdateWiring( null );
		} // Transform

		/// <summary>
		/// Updates the object modification state.
		/// </summary>
		/// <param name="eventArgs">
		/// The event args to send.
		/// </param>
		public override void UpdateModified( BaseObjectEventArgs eventArgs )
		{
			base.UpdateModified( eventArgs );
			// With no linked elements there is no wiring to update or delete.
			if ( objectWiredElements == null || objectWiredElements.Count == 0 )
				return;
			try
			{
				// if geometry is deleted, delete all the connections
				if ( eventArgs.Description == BaseObjectEventDescription.Deleting
					|| eventArgs.Description == BaseObjectEventDescription.Deleting2 )
					DisconnectWiredElement( null );
				// if geometry has been modified, update the wiring
				if ( eventArgs.Description == BaseObjectEventDescription.Modified )
					UpdateWiring( null );
			} // try
			catch ( Exception e )
			{
				Logging.Log( this, e );
			} // catch
		} // UpdateModified

		/// <summary>
		/// This method is the default notification method for all listeners, which are the wired elements.
		/// If one wired element sends an update notification, all listeners receive it and this method updates the wiring.
		/// </summary>
		/// <param name="eventArgs">
		/// The event args to use.
		/// </param>
		protected override void OnBaseObjectNotification( BaseObjectEventArgs eventArgs )
		{
			WiredElement w;

			base.OnBaseObjectNotification( eventArgs );
			w = eventArgs.Sender as WiredElement;
			if ( w == null )
				return;
			// Notifications are handled only from elements that are linked or referenced by this
			// one.
			if ( objectWiredElements == null || !( objectWiredElements.Contains( w ) || HasReferenceTo( w ) ) )
				return;
			Boolean viewManUpdate = false;

			try
			{
				// geometry has changed -> update wiring
				if ( eventArgs.Description == BaseObjectEventDescription.GeometryChanged
					|| eventArgs.Description == BaseObjectEventDescription.Transformed
					|| eventArgs.Description == BaseObjectEventDescription.Moved
					|| eventArgs.Description == BaseObjectEventDescription.Rotated )
				{
					// Each branch records whether it disabled the views, and the finally block
					// re-enables them once.
					viewManUpdate = Document.DisableAllViewMans( ViewManUpdateFlags );
					ObjectDocument.ViewManRemove( this, false );
					UpdateWiring( w );
					ObjectDocument.ViewManInsert( this, false );
				} // if
				// wired element has been modified -> add wired element
				if ( eventArgs.Description == BaseObjectEventDescription.Modified )
				{
					viewManUpdate = Document.DisableAllViewMans( ViewManUpdateFlags );
					ObjectDocument.ViewManRemove( this, false );
					// A modified referenced element becomes linked; if it is already linked,
					// AddWiredElement returns -1 without rewiring.
					AddWiredElement( w, false );
					ObjectDocument.ViewManInsert( this, false );
				} // if
				// wired element is deleted -> remove wired element
				if ( eventArgs.Description == BaseObjectEventDescription.Deleting
					|| eventArgs.Description == BaseObjectEventDescription.Deleting2 )
				{
					viewManUpdate = Document.DisableAllViewMans( ViewManUpdateFlags );
					ObjectDocument.ViewManRemove( this, false );
					RemoveWiredElement( w, false );
					ObjectDocument.ViewManInsert( this, false );
				} // if
				// exchange reference
				if ( eventArgs.Description == BaseObjectEventDescription.ExchangeReferenceTo )
				{
					viewManUpdate = Document.DisableAllViewMans( ViewManUpdateFlags );
					ObjectDocument.ViewManRemove( this, false );
					WiredElement wnew = eventArgs.Data as WiredElement;
					if ( wnew != null )
						ExChangeReference( w, wnew );
					ObjectDocument.ViewManInsert( this, false );
				} // if
			} // try
			finally
			{
				if ( viewManUpdate )
					ObjectDocument.EnableAllViewMans( true );
			}
		} // OnBaseObjectNotification

		/// <summary>
		/// Exchanges reference between old and new object.
		/// </summary>
		/// <param name="removingObject">
		/// The removing object to use.
		/// </param>
		/// <param name="insertingObject">
		/// The inserting object to use.
		/// </param>
		/// <exception cref="BaseArgumentNullException">
		/// <c>removingObject or insertingObject</c> has a null value.
		/// </exception>
		public override void ExChangeReference( BaseObject removingObject, BaseObject insertingObject )
		{
			WiredElement wOld;
			WiredElement wNew;

			if ( removingObject == null )
				throw new BaseArgumentNullException( "removingObject" );
			if ( insertingObject == null )
				throw new BaseArgumentNullException( "insertingObject" );
			wOld = removingObject as WiredElement;
			wNew = insertingObject as WiredElement;
			// Exchanges between objects that are not wired elements are left to the base class.
			if ( wOld == null || wNew == null )
			{
				base.ExChangeReference( removingObject, insertingObject );
				return;
			} // if
			// The old element's wire is deleted and a new one is routed to the replacement, so the
			// wire is not retargeted in place.
			RemoveWiredElement( wOld, false );
			AddWiredElement( wNew, false );
		} // ExChangeReference

		/// <summary>
		/// This method sets the references of the attached elements.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			// Only GUIDs that resolve to objects of the right type are restored; unresolved ones
			// are silently dropped.
			foreach ( Guid wireGuid in objectReconstructedWires )
			{
				BaseWire wire = ObjectDocument.FindBaseObjectByGuid( wireGuid ) as BaseWire;

				if ( wire != null )
					objectWires.Add( wire );
			} // foreach
			foreach ( Guid elemGuid in objectReconstructedWiredElements )
			{
				WiredElement element = ObjectDocument.FindBaseObjectByGuid( elemGuid ) as WiredElement;

				if ( element != null )
					objectWiredElements.Add( element );
			} // foreach
			// Wiring is rebuilt only after the whole foil has reconstructed its references,
			// because the linked elements may not be ready yet. The handler unsubscribes itself
			// after its first run.
			ObjectFoil.ReconstructedReferences += new EventHandler( Foil_ReconstructedReferences );
		} // OnReconstructReferences

		/// <summary>
		/// This method sets all the references of the attached elements.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
			ConstructSolidGeometry();
		} // OnReconstructSolidGeometry

		/// <summary>
		/// Assists serialization.
		/// </summary>
		/// <param name="info">
		/// The serialize info to use.
		/// </param>
		/// <param name="context">
		/// The streaming context to use.
		/// </param>
		/// <exception cref="ArgumentNullException">
		/// <c>info</c> has a null value.
		/// </exception>
		public override void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			// The saved version must match the one the deserializing constructor reads, and saved
			// models depend on it.
			base.ObjectVersion = WiredElement.ObjectVersion;
			base.GetObjectData( info, context );
			// The GUID lists are rebuilt from the live lists on every save, so stale GUIDs from
			// loading are never written back.
			if ( objectReconstructedWires == null )
				objectReconstructedWires = new GuidCollList();
			else
				objectReconstructedWires.Clear();
			foreach ( BaseWire wire in objectWires )
				objectReconstructedWires.Add( wire.ObjectGuid );
			// These key names must match the ones read in the deserializing constructor.
			info.AddValue( "Wires", objectReconstructedWires );
			if ( objectReconstructedWiredElements == null )
				objectReconstructedWiredElements = new GuidCollList();
			else
				objectReconstructedWiredElements.Clear();
			foreach ( WiredElement element in objectWiredElements )
				objectReconstructedWiredElements.Add( element.ObjectGuid );
			info.AddValue( "WiredElements", objectReconstructedWiredElements );
		} // GetObjectData

		#endregion public overrides


		#region internal methods

		/// <summary>
		/// Gets the index of the wire which has the same source/target connection.
		/// </summary>
		/// <param name="wiredElement">
		/// The wired element to use.
		/// </param>
		/// <returns>
		/// Returns the index of the wire, or -1 if a wire not found.
		/// </returns>
		protected Int32 GetWireIndex( IWiredElement wiredElement )
		{
			Int32 count = objectWires.Count;

			for ( Int32 i = 0; i < count; i++ )
			{
				BaseWire wire = objectWires[ i ];

				// The first pass matches by reference. The second pass falls back to matching by
				// GUID, which finds wires whose endpoint is a different instance of the same
				// object. Both passes return the first wire touching the element, whether it is
				// the source or the target.
				if ( wire.Target == wiredElement )
					return i;
				if ( wire.Source == wiredElement )
					return i;
			} // for
			for ( Int32 i = 0; i < count; i++ )
			{
				BaseWire wire = objectWires[ i ];

				// This dereferences Target and Source, so every wire in the list must have both
				// endpoints set. RebuildWire sets them on every wire it builds.
				if ( wire.Target.ObjectGuid.Equals( wiredElement.ObjectGuid ) )
					return i;
				if ( wire.Source.ObjectGuid.Equals( wiredElement.ObjectGuid ) )
					return i;
			} // for
			return -1;
		} // GetWireIndex

		/// <summary>
		/// Rebuilds the wire by the specified target element.
		/// </summary>
		/// <param name="wire">
		/// The wire to rebuild.
		/// </param>
		/// <param name="targetElement">
		/// The target element to use.
		/// </param>
		/// <exception cref="BaseArgumentNullException">
		/// <c>wire</c> has a null value.
		/// <c>targetElement</c> has a null value.
		/// </exception>
		protected virtual void RebuildWire( BaseWire wire, IWiredElement targetElement )
		{
			Vector3 sourcePos;
			Vector3 targetPos;
			Vector3 xAxis;
			Vector3 yAxis;

			if ( wire == null )
				throw new BaseArgumentNullException( "wire" );
			if ( targetElement == null )
				throw new BaseArgumentNullException( "targetElement" );
			wire.Source = this;
			wire.Target = targetElement;
			sourcePos = GetWirePos( null );
			targetPos = targetElement.GetWirePos( null );
			xAxis = Vector3.unitX;
			yAxis = Vector3.unitY;
			// Flattens the source onto the target's height so the routing is planar; e.g. source
			// (0,0,5) and target (4,3,0) give a source position of (0,0,0).
			sourcePos.z = targetPos.z;
			// A polyline with fewer than three points is discarded and rerouted from scratch,
			// while one with three or more points keeps its shape and only has its ends adjusted
			// below. Lowering this threshold would throw away user-edited routes.
			if ( wire.Poly.PointCount < 3 )
			{
				wire.Poly.Points.Clear();
				// The route leaves the source along the X axis and enters the target along the Y
				// axis, and the corner is where those two lines cross. For example, source (0,0)
				// and target (4,3) give the corner (4,0).
				Line3 lineSource = new Line3( sourcePos, sourcePos + xAxis );
				Line3 lineTarget = new Line3( targetPos, targetPos + yAxis );
				IntersectionResult result = lineSource.Intersection( lineTarget );
				if ( result != null && result.IsIntersecting )
				{
					wire.Poly.Points.Add( sourcePos );
					wire.Poly.Points.Add( result.Intersection3 );
					wire.Poly.Points.Add( targetPos );
				}
				else
				{
					// If the two lines do not intersect, a straight segment is used instead.
					wire.Poly.Points.Add( sourcePos );
					wire.Poly.Points.Add( targetPos );
				} // if
			} // if
			if ( wire.Props.AutoAdjustSourcePos && wire.Poly.PointCount >= 3 )
			{
				// The end points are moved onto the current element positions. The neighbouring
				// bend is then re-intersected so that the first segment stays parallel to X and
				// the next one stays parallel to Y.
				wire.Poly.FirstPoint.CopyValuesFrom( sourcePos );
				// The indexer results are changed in place with CopyValuesFrom, so this only takes
				// effect if the polyline hands out its own point instances.
				Vector3 p1 = wire.Poly[ 1 ];
				Vector3 p2 = wire.Poly[ 2 ];
				Line3 lineSource = new Line3( sourcePos, sourcePos + xAxis );
				Line3 lineTarget = new Line3( p2, p2 + yAxis );
				IntersectionResult result = lineSource.Intersection( lineTarget );
				if ( result != null && result.IsIntersecting )
					p1.CopyValuesFrom( result.Intersection3 );
			} // if
			if ( wire.Props.AutoAdjustTargetPos && wire.Poly.PointCount >= 3 )
			{
				wire.Poly.LastPoint.CopyValuesFrom( targetPos );
				// This mirrors the source step from the other end: the second-last point is
				// recomputed from the last position and the third-last point. It needs at least
				// three points, which the guard ensures.
				Vector3 p1 = wire.Poly[ wire.Poly.PointCount - 2 ];
				Vector3 p2 = wire.Poly[ wire.Poly.PointCount - 3 ];
				// The segments alternate X and Y from the source, so the last one runs along Y
				// when the point count is odd and along X when it is even.
				bool lastAlongY = wire.Poly.PointCount % 2 == 1;
				Line3 lineSource = new Line3( targetPos, targetPos + ( lastAlongY ? yAxis : xAxis ) );
				Line3 lineTarget = new Line3( p2, p2 + ( lastAlongY ? xAxis : yAxis ) );
				IntersectionResult result = lineSource.Intersection( lineTarget );
				if ( result != null && result.IsIntersecting )
					p1.CopyValuesFrom( result.Intersection3 );
			} // if
			// try to remove unnecessary points of polygon
			wire.Poly.RemoveUnnecessaryPoints();
		} // RebuildWire

		#endregion internal methods


		#region private methods

		/// <summary>
		/// Creates or updates the wiring between the source and the target of the connection.
		/// </summary>
		/// <param name="wiredElement">
		/// The target wired elements to use, mostly an element of
		/// the <c>WiredElements</c> collection.
		/// </param>
		private void ConnectWiredElement( IWiredElement wiredElement )
		{
			// If a wire to this element already exists, it is rebuilt in place. Otherwise a new
			// wire is created, so calling this repeatedly never duplicates wires.
			Int32 index = GetWireIndex( wiredElement );
			BaseWire wire;

			// update wire
			if ( index >= 0 )
			{
				wire = objectWires[ index ];
				if ( wire == null )
					return;
				// The wire is taken out of the views while its geometry changes and put back
				// afterwards, so the views index it by its new shape.
				ObjectDocument.ViewManRemove( wire, false );
				RebuildWire( wire, wiredElement );
				ObjectDocument.ViewManInsert( wire, false );
				return;
			} // if
			// create wire
			Boolean defaultPropsFound = true;
			WireProperties properties = Application.BaseProps.FindBaseProperties( typeof( BaseWire ), 0 ) as WireProperties;
			if ( properties == null )
			{
				properties = new WireProperties();
				defaultPropsFound = false;
			} // if
			wire = new BaseWire
			(
				this.ObjectDocument,
				false,
				new Poly3( 3, false ),
				properties,
				false,
				defaultPropsFound
			);
			// The wire is routed before it is inserted, so the document never holds a wire without
			// points.
			RebuildWire( wire, wiredElement );
			objectWires.Add( wire );
			ObjectDocument.Insert( wire, this.ObjectFoil, Document.UndoMode.None );
		} // ConnectWiredElement

		/// <summary>
		/// Disconnects and deletes the wire between the source and the target of the connection.
		/// </summary>
		/// <param name="wiredElement">
		/// The target wired elements to use, mostly an element of
		/// the <c>WiredElements</c> collection.
		/// If the parameter has a <c>null</c> value all wires will be removed.
		/// </param>
		private void DisconnectWiredElement( IWiredElement wiredElement )
		{
			Int32 index;

			// wiredElement == null -> remove all wires
			if ( wiredElement == null )
			{
				// Null means every wire is removed from the document and the list is cleared. The
				// wired-element list itself is left alone; callers clear it when needed.
				foreach ( BaseWire wire in objectWires )
					ObjectDocument.Remove( wire, Document.UndoMode.None, true, false );
				objectWires.Clear();
				return;
			} // if
			// remove wire
			index = GetWireIndex( wiredElement );
			if ( index >= 0 )
			{
				ObjectDocument.Remove( objectWires[ index ], Document.UndoMode.None, true, false );
				objectWires.RemoveAt( index );
			} // if
		} // DisconnectWiredElement

		/// <summary>
		/// This event is fired if the object sends the reconstructed reference notification.
		/// </summary>
		/// <param name="sender">
		/// Sender object.
		/// </param>
		/// <param name="e">
		/// Event args.
		/// </param>
		private void Foil_ReconstructedReferences( Object sender, EventArgs e )
		{
			UpdateWiring( null );
			// Removing a freshly created delegate works because delegate equality compares the
			// target and the method.
			ObjectFoil.ReconstructedReferences -= new EventHandler( Foil_ReconstructedReferences );
		} // Foil_ReconstructedReferences

		#endregion private methods

	} // WiredElement
} // Brivelin.CyAEC.Elements.Wiring
