/*
 * Declares the COM-visible contract for a node in a scene tree. Each node has a name and GUIDs, a
 * parent, a root and index-addressed children, along with local, texture and world transforms,
 * local and world bounds and a material. The transform and bounds properties have getters only, so
 * callers change them through TransformControl or the node's methods rather than by assignment.
 * Beyond tree access, the contract covers rendering into an IRenderer, chunk-based stream IO, ray
 * picking and geometry edits such as welding, face reversal and normal or texture coordinate
 * recalculation. It also has queries that fill caller-supplied lists with lights, materials and
 * snap points.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.IO;

using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Collections;


namespace Torvolio.CyVisu.Public
{



	/// <summary>
	/// Dual interface with a fixed Guid. Early-bound COM clients call members by vtable slot in
	/// declaration order, and late-bound clients call them by DispId. Inserting, reordering or
	/// renumbering members breaks existing clients, while appending a member with the next free
	/// DispId keeps them working. The ICloneable base is a separate .NET interface, so its
	/// parameterless Clone is not part of this interface's COM vtable.
	/// </summary>
	[ComVisibleAttribute(true), Guid("28C19D3D-2BEE-424f-A3D6-66B2E6E6FCAE"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ISceneNode: ICloneable
    {
        // *******************************************************************
		// Name des Knotens

		[DispId(1)]
		string Name { get; set; }

	    // *******************************************************************
		// NameGUID des Knotens

		[DispId(2)]
		Guid NameGUID { get; set; }

	    // *******************************************************************
		// Parent des Knotens

		[DispId(3)]
		ISceneNode Parent { get; set; }

	    // *******************************************************************
		// Root des Knotens

		[DispId(4)]
		ISceneNode Root { get; }

	    // *******************************************************************
		// ChildCount - Anzahl der Children des Knotens

		[DispId(5)]
		int ChildCount { get; }

	    // *******************************************************************
		// IsInternal

		[DispId(6)]
		bool IsInternal { get; set; }

	    // *******************************************************************
		// Visible

		[DispId(7)]
		bool Visible { get; set; }

	    // *******************************************************************
		// LocalTransform - Lokale Transformation

		[DispId(8)]
		Transform3D LocalTransform { get; }

	    // *******************************************************************
		// TextureTransform - Texture Transformation

		[DispId(9)]
		Transform3D TextureTransform { get; }

	    // *******************************************************************
		// WorldTransform - Weltkoordinaten des Knotens

		[DispId(10)]
		Transform3D WorldTransform { get; }

	    // *******************************************************************
		// TransformControl

		[DispId(11)]
		ITransformControl TransformControl { get; }

	    // *******************************************************************
		// LocalBounds - Bounds in lokaler Geometrie

		[DispId(12)]
		IBounds LocalBounds { get; }

	    // *******************************************************************
		// WorldBounds - Bounds auf der gezeichnet wird

		[DispId(13)]
		IBounds WorldBounds { get; }

	    // *******************************************************************
		// Drawable - Objekt enthält Geomtrie die gerendert werden kann

		[DispId(14)]
		bool Drawable { get; }

        // *******************************************************************
		// Factory - Klasse, einen SceneNode konkret erzeuen kann

		[DispId(15)]
		ISceneNodeFactory Factory { get; }

        // *******************************************************************
		// DisplayList - Vaertexliste für den Renderer

        [DispId(16)]
        IDisplayList DisplayList { get; }
        
        // *******************************************************************
		// Selectable

        [DispId(17)]
        bool Selectable { get; set; }
        
        // *******************************************************************
		// Selected

        [DispId(18)]
        bool Selected { get; set; }
        
        // *******************************************************************
		// Transparent

        [DispId(19)]
        bool Transparent { get; set; }
        
        // *******************************************************************
		// Highlighted

        [DispId(20)]
        bool Highlighted { get; set; }

        
        /// <summary>
        /// Unlike its neighbours it carries no DispId, so COM interop assigns its dispatch id
        /// instead of taking one from the fixed 1 to 83 range. Late-bound clients must look it up
        /// by name. Its vtable slot still follows declaration order, between Highlighted and
        /// Moveable.
        /// </summary>
        bool Customized { get; set; }
        
        // *******************************************************************
		// Moveable

        [DispId(21)]
        bool Moveable { get; set; }

        // *******************************************************************
        // Material

        [DispId(22)]
        IMaterial Material { get; set; }

        // *******************************************************************
        // DefaultZ

        [DispId(23)]
        double DefaultZ { get; set; }

        // *******************************************************************
        // DropMode

        [DispId(24)]
        DropMode DropMode { get; set; }

        // *******************************************************************
        // GUID
        [DispId(25)]
        Guid GUID { get; set; }

        // *******************************************************************
        // GuidString
        [DispId(26)]
        string GuidString { get; set; }

        // *******************************************************************
        // HasSnapPoints
        [DispId(27)]
        bool HasSnapPoints { get; }

        // *******************************************************************
        // SnapPoints
        [DispId(28)]
        IVector3List SnapPoints { get; }

        // *******************************************************************
        // SnapSource
        [DispId(29)]
        bool SnapSource { get; set; }

        // *******************************************************************
        // SnapTarget
        [DispId(30)]
        bool SnapTarget { get; set; }

        // *******************************************************************
        // HasGhost
        [DispId(31)]
        bool HasGhost { get; set; }

        // *******************************************************************
        // GhostOffset
        [DispId(32)]
        Vector3 GhostOffset { get; set; }

        // *******************************************************************
        // Selected
        [DispId(33)]
        bool IsSelected { get; }

        // *******************************************************************
        // Transparent
        [DispId(34)]
        bool IsTransparent { get; }

        // *******************************************************************
        // Highlighted
        [DispId(35)]
        bool IsHighlighted { get; }

        /// <summary>
        /// Read-only partner of Customized, in the same pattern as IsSelected, IsTransparent and
        /// IsHighlighted beside their settable forms; like Customized it has no DispId.
        /// </summary>
        bool IsCustomized { get; }

        // *******************************************************************
        // NonVisualChunks
        [DispId(36)]
        IFileChunkList NonVisualChunks { get; }

        // *******************************************************************
		// HasLightSource

        [DispId(37)]
        bool HasLightSource { get; }

        // *******************************************************************
		// Tag

        [DispId(38)]
        object Tag { get; set; }

        // *******************************************************************
		// LockDispose

        [DispId(39)]
        bool LockDispose { get; set; }

        // *******************************************************************
		// SolidMaterialIndex

        [DispId(40)]
        int SolidMaterialIndex { get; set; }

        // *******************************************************************
		// HasMeasures

        [DispId(41)]
        bool HasMeasures { get; }

        // *******************************************************************
		// Measures

        [DispId(42)]
        IMeasurement3DList Measures { get; }

        // *******************************************************************
		// HasLines3D

        [DispId(43)]
        bool HasLines3D { get; }

        // *******************************************************************
		// Lines3D

        [DispId(44)]
        IColoredLine3List Lines3D { get; }
        /// <summary>
        /// EventHandler carries no bounds data, so a handler must read LocalBounds or WorldBounds
        /// from the sender itself. Through COM the event appears as add and remove accessor
        /// methods.
        /// </summary>
        [DispId(45)]
        event EventHandler BoundsChanged;
        /// <summary>
        /// Overload beside the inherited ICloneable Clone; it returns ISceneNode rather than object
        /// and takes two flags, one for materials and one for textures.
        /// </summary>
        [DispId(46)]
        ISceneNode Clone(bool cloneMaterials, bool cloneTextures);
        /// <summary>
        /// Takes the same two flags as Clone; CopyFrom works with a sourceNode and CopyTo below
        /// with a targetNode, so the pair covers both directions between two nodes.
        /// </summary>
        [DispId(47)]
        void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures);
        [DispId(48)]
        void CopyTo(ISceneNode targetNode, bool cloneMaterials, bool cloneTextures);
        /// <summary>
        /// Children are addressed by int index, with ChildCount giving the count; FindChild maps a
        /// node back to an int.
        /// </summary>
        [DispId(49)]
        ISceneNode GetChild(int index);
        /// <summary>
        /// Returns an int, the same type that GetChild takes and FindChild returns.
        /// </summary>
        [DispId(50)]
        int AddChild(ISceneNode node);
        [DispId(51)]
        void RemoveChild(ISceneNode node);
        /// <summary>
        /// RemoveChild takes the node itself while RemoveChildren takes nothing; neither returns a
        /// result, so a caller that needs to know whether a node was a child can ask FindChild
        /// first.
        /// </summary>
        [DispId(52)]
        void RemoveChildren();
        [DispId(53)]
        int FindChild(ISceneNode node);

        // *******************************************************************
        // Render - zeichnet das Objekt
        [DispId(54)]
        void Render(IRenderer target);

        // *******************************************************************
        // WriteChunk - speichert das Objekt
        [DispId(55)]
        int WriteChunk(Stream inStream);

        // *******************************************************************
        // ReadChunk -   liest das Objekt
        [DispId(56)]
        bool ReadChunk(Stream inStream, int dataLen);

        // *******************************************************************
        // Intersect (bestimmte genaue VI des strahls mit dem Grafikobj)
        [DispId(57)]
        bool IntersectsRay(Ray r);
        /// <summary>
        /// node is passed by ref, so the call can hand a different node back to the caller. face is
        /// out, so every implementation must assign it on each return path, whatever the bool
        /// result. pos, nrm and tex are passed by value.
        /// </summary>
        [DispId(58)]
        bool GetRayIntersection(Ray r, ref ISceneNode node, Vector3 pos, Vector3 nrm, Vector2 tex, out int face);

        // *******************************************************************
		// HardTranslate - verschiebt Vertices 
        [DispId(59)]
        void HardTranslate(Vector3 trans);
        [DispId(60)]
        void HardCenterObject();
        [DispId(61)]
        void ApplyTransformToGeometry();

        // *******************************************************************
		// InvalidateTransform - transform ist veraltet weil LocalTransform
		// geändert wurde kann auf Child Objekten eine 
		// InvalidateTransform aufrufen (recurse = true) wird dieser Aufruf
		// an die Children des Objektes weitergereicht 
		// InvalidateTransform wird vom eingenen Control aufgerufen 
		// nachdem LocalTransform verändert wurde

        [DispId(62)]
        void InvalidateTransform(bool recurse);

        // *******************************************************************
        // InvalidateBounds - invalidiert von diesem Knoten aus die Bounds
		// und alle Bounds seiner Parents.
		// reicht diesen Aufruf je nach Parameter recurse an
		// seine Children weiter

        [DispId(63)]
        void InvalidateBounds(bool recurse);

        // *******************************************************************
        // ExtractLights - liefert alle Lichtquellen in der Szene
        [DispId(64)]
        void ExtractLights(ISceneNodeList outLights);
        /// <summary>
        /// The world-space queries come in two forms: one returns a Vector3, and the variant ending
        /// in 2 returns three doubles through out parameters, which any COM client can read without
        /// the Vector3 type.
        /// </summary>
        [DispId(65)]
        Vector3 GetWorldPosition();
        [DispId(66)]
        void GetWorldPosition2(out double x, out double y, out double z);
        [DispId(67)]
        Vector3 GetWorldExtends();
        [DispId(68)]
        void GetWorldExtends2(out double x, out double y, out double z);
        /// <summary>
        /// Fills a list the caller creates and owns rather than returning a new one; ExtractLights
        /// and ExtractSnapPoints follow the same pattern.
        /// </summary>
        [DispId(69)]
        void ExtractMaterials(IMaterialList mats);
        /// <summary>
        /// curID is passed by ref, so one running counter can be carried through several calls, for
        /// example across sibling nodes, and the caller sees the value it ended at. The overload
        /// below takes no counter.
        /// </summary>
        [DispId(70)]
        void ReassignMaterials(IMaterialList mats, ref int curID);
        [DispId(71)]
        void ReassignMaterials(IMaterialList mats);
        [DispId(72)]
        int CountMaterials();

        /// <summary>
        /// WeldMaterials, RevertFaces and ReassignMaterials are overloaded. COM has no overloading,
        /// so the type library exporter gives the later overloads suffixed names such as
        /// WeldMaterials_2, and late-bound clients must use those names.
        /// </summary>
        [DispId(73)]
        void WeldMaterials();
        [DispId(74)]
        void WeldMaterials(bool ignoreName);
        [DispId(75)]
        void WeldGeometry();
        [DispId(76)]
        void RevertFaces();
        [DispId(77)]
        void RevertFaces(bool revertNormals);
        /// <summary>
        /// Adds to the caller-supplied points list like ExtractMaterials, with the transformed flag
        /// chosen per call; the SnapPoints property is the separate read-only list on the node.
        /// </summary>
        [DispId(78)]
        void ExtractSnapPoints(IVector3List points, bool transformed);
        [DispId(79)]
        void RecalcNormals();
        /// <summary>
        /// mode is a TextureMode; across COM it travels as the enum's int, with Planar as 0 and
        /// each later member numbered on from PerPlanarFace's 4.
        /// </summary>
        [DispId(80)]
        void RecalcTexcoords(TextureMode mode);
        [DispId(81)]
        void ScaleTexcoords(double su, double sv);
        /// <summary>
        /// face is a face index, the same kind of int that GetRayIntersection gives back through
        /// its out parameter and that SnapResult.FaceHit holds; the three sharp flags all come back
        /// as out parameters.
        /// </summary>
        [DispId(82)]
        void GetFaceBorderInfo(int face, out bool aSharp, out bool bSharp, out bool cSharp);
        /// <summary>
        /// Unlike the other members, this one uses a generic List, which COM cannot expose, so only
        /// .NET callers can use this property.
        /// </summary>
        [DispId(83)]
        List<Text3DData> TextData { get; }
    };
}
