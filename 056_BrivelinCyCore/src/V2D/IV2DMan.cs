/*
 * Declares what a 2D view manager offers base objects. Insert methods each take the owning base
 * object first, then geometry (3D points, arcs, rectangles, polygons or texts, or 2D lines and
 * polygons), style properties and behaviour flags. Query methods search one view map for the
 * objects at a point, the objects touching a box or the dynamic reference lines. A last call
 * returns the 2D lines of one base object. Most insert shapes come in pairs, one overload with a
 * trailing priority and one without; which priority the shorter one uses is left to the
 * implementation.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Drawing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Settings;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Text;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// What a base object calls to build its representation in a 2D view manager: it inserts
	/// points, lines, arcs, polygons, images and texts (world coordinates) as 2D view objects.
	/// </summary>
	public interface IV2DMan
	{
		void InsertPoint(BaseObject baseObject, Vector3 point, MarkerProperties markerProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertPoint(BaseObject baseObject, Vector3 point, MarkerProperties markerProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		void InsertLineSegment(BaseObject baseObject, Vector3 point1, Vector3 point2, LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertLineSegment(BaseObject baseObject, Vector3 point1, Vector3 point2, LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		/// <summary>
		/// Takes 2D points instead of 3D ones; here the overload without priority is declared
		/// first, the other way round from the Vector3 pair.
		/// </summary>
		void InsertLineSegment(BaseObject baseObject, Vector2 point1, Vector2 point2, LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		void InsertLineSegment(BaseObject baseObject, Vector2 point1, Vector2 point2, LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		/// <summary>
		/// Adds a deviation line style beside the line properties and exists only with a priority.
		/// </summary>
		void InsertDeviationLineSegment(BaseObject baseObject, Vector3 point1, Vector3 point2, LineProperties lineProps, GDIDeviationLineStyle deviationStyle, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		/// <summary>
		/// Takes two 3D lines rather than two points, plus a deviation style; like the deviation
		/// segment, it has only the overload with priority.
		/// </summary>
		void InsertInsulationSegment(BaseObject baseObject, Line3 line1, Line3 line2, LineProperties lineProps, GDIDeviationLineStyle deviationStyle, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		/// <summary>
		/// Takes the same arguments as the Vector3 line segment overloads; only the method name
		/// separates an unbounded line from a segment.
		/// </summary>
		void InsertInfiniteLine(BaseObject baseObject, Vector3 point1, Vector3 point2, LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertInfiniteLine(BaseObject baseObject, Vector3 point1, Vector3 point2, LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		void InsertArc3(BaseObject baseObject, Arc3 arc, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertArc3(BaseObject baseObject, Arc3 arc, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		/// <summary>
		/// The four corners are passed one by one, so the rectangle need not lie along the axes;
		/// the corner order is up to the caller.
		/// </summary>
		void InsertRect(BaseObject baseObject, Vector3 pt1, Vector3 pt2, Vector3 pt3, Vector3 pt4, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertRect(BaseObject baseObject, Vector3 pt1, Vector3 pt2, Vector3 pt3, Vector3 pt4, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		/// <summary>
		/// Takes the same corner and style arguments as InsertRect; the signature has no parameter
		/// for image data.
		/// </summary>
		void InsertImage(BaseObject baseObject, Vector3 pt1, Vector3 pt2, Vector3 pt3, Vector3 pt4, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertImage(BaseObject baseObject, Vector3 pt1, Vector3 pt2, Vector3 pt3, Vector3 pt4, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		void InsertPoly3Ex(BaseObject baseObject, Poly3Ex poly, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertPoly3Ex(BaseObject baseObject, Poly3Ex poly, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		void InsertPoly3(BaseObject baseObject, Poly3 poly, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertPoly3(BaseObject baseObject, Poly3 poly, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		void InsertPoly2Ex(BaseObject baseObject, Poly2Ex poly, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertPoly2Ex(BaseObject baseObject, Poly2Ex poly, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		void InsertPoly2(BaseObject baseObject, Poly2 poly, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertPoly2(BaseObject baseObject, Poly2 poly, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags);

		/// <summary>
		/// Angle, colour and line count are given one by one here, and the text is sized by
		/// worldHeight and worldWidth as well as by the font.
		/// </summary>
		void InsertText(BaseObject baseObject, Vector3 position, string text, System.Drawing.Font font, double worldHeight, double worldWidth, double angle, Color color, int lineCount, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		void InsertText(BaseObject baseObject, Vector3 position, string text, System.Drawing.Font font, double worldHeight, double worldWidth, double angle, Color color, int lineCount, V2DObjectBehaviorFlags objectBehaviorFlags);

		/// <summary>
		/// Bundles angle, colour and line count into a TextData and has only the overload with
		/// priority.
		/// </summary>
		void InsertText(BaseObject baseObject, Vector3 position, string text, Font font, double worldHeight, double worldWidth, TextData textData, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		/// <summary>
		/// A TextProperties object replaces the font and the separate text arguments; this pair
		/// again puts priority last.
		/// </summary>
		void InsertText(BaseObject baseObject, Vector3 position, TextProperties textProps, double worldHeight, double worldWidth, V2DObjectBehaviorFlags objectBehaviorFlags);

		void InsertText(BaseObject baseObject, Vector3 position, TextProperties textProps, double worldHeight, double worldWidth, V2DObjectBehaviorFlags objectBehaviorFlags, int priority);

		/// <summary>
		/// Adds a 2D object that is already built and takes no flags or priority, so the object
		/// brings its own.
		/// </summary>
		void InsertV2DObject(BaseObject baseObject, V2DObject v2dObject);

		/// <summary>
		/// The list form of InsertV2DObject, with every object under one base object.
		/// </summary>
		void InsertV2DObjectList(BaseObject baseObject, V2DObjectList v2dObjectList);

		/// <summary>
		/// Each query takes a view map, so its result refers to one view, and returns a collection
		/// list rather than a single hit.
		/// </summary>
		V2DObjectCollList V2DObjectsContainingPoint(ViewMap2D viewMap, Vector2 point);

		V2DObjectCollList V2DObjectsDynamicReferenceLines(ViewMap2D viewMap, Vector2 point);

		/// <summary>
		/// Set snapableObjectsOnly to restrict the result to objects that can be snapped to.
		/// </summary>
		V2DObjectCollList V2DObjectsIntersecting(ViewMap2D viewMap, BBox2 bBox, bool snapableObjectsOnly);

		/// <summary>
		/// Unlike the queries, this works per base object and takes no view map.
		/// </summary>
		Line2List Get2DLines(BaseObject baseObject);
	}
}
