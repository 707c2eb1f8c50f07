/*
 * Builds the 3D and 2D display of one module row in an opposed flat-roof layout. RebuildVisuObject
 * reads the row's grid and plant properties from the parent area. For every field of the row that
 * holds a module it places two module copies pointing opposite ways and marks their 2D outlines by
 * whether the field is assignable. It then passes the row's trace lines to BuildProfiles for the
 * mounting profiles. All geometry is built in grid-local coordinates and moved to world space in
 * one step at the end.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Flat.Modules;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.VisuSolarPlant;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Base;
using Torvolio.CyCore.V2D.Splines;
using Torvolio.CyCore.V2D.Icons;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.General;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Collections;
using Torvolio.CySolid.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CySolid;
using Torvolio.CaltaRa;
using Torvolio.CyMath.Intersection;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed
{
	[Serializable()]
	public class GenericFlatOpposedElement: FlatRoofElementBase
	{
		/// <summary>
		/// Shared by every instance: RebuildVisuObject clones and transforms it once per placed
		/// module, so it must be set before a row with modules is rebuilt.
		/// </summary>
		internal static			V2DObjectList				ModuleOutline;

		#region Constructors

		public					GenericFlatOpposedElement (Document doc, SolarModulRowProperties props)
			: base (doc, props)
		{
		}

		public				GenericFlatOpposedElement (GenericFlatOpposedElement source)
			: base (source)
		{
		}

		public				GenericFlatOpposedElement (SerializationInfo info,
														StreamingContext context)
			: base (info,context)
		{
		}

		#endregion

		#region Copy

		public override object	Clone ()
		{
			GenericFlatOpposedElement copy = new GenericFlatOpposedElement (this);
			// Unlike CloneUndo, a clone gets a fresh objectGuid.
			copy.objectGuid = Guid.NewGuid ();
			return copy;
		}

		public override object	CloneUndo ()
		{
			return new GenericFlatOpposedElement (this);
		}
		#endregion

		#region Methods

		internal static void  ResetStatics ()
		{
			PrefixText = "";
			SuffixText = "";
			ModuleOutline = null;
		}

		#endregion

		#region Overrides

		public override String		GetTypeName (TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Plural: return Strings.strGenericFlatRoofPlural;
				case TypeNameCase.Genitive: return Strings.strGenericFlatRoofGenitive;
			}

			return Strings.strGenericFlatRoofSingular;
		}

		/// <summary>
		/// Asks the first view whose view manager is a ViewMan3D; with no document or no such view,
		/// the subtype counts as visible.
		/// </summary>
		private bool			IsSubTypeVisible (int type)
		{
			ViewMan3D viewMan = null;

			if (objectDocument != null)
			{
				foreach (IView view in objectDocument.Views)
				{
					viewMan = view.ViewMap.ViewMan as ViewMan3D;

					if (viewMan != null)
						break;
				}
			}

			return viewMan == null || viewMan.ViewVisibilities.IsObjectSubTypeVisible (this, type);
		}

		/// <summary>
		/// Makes two straight profile solids (radius 0) per trace line, dropping the line's own z.
		/// One is shifted half a profile height in y and half a profile width in z. The other lies
		/// a further FieldSize.y minus the profile height along y. With FieldSize.y 2.0 and
		/// ProfileHeightH 0.04, they run 0.02 and 1.98 above the line.
		/// </summary>
		private void			BuildProfiles (GenericFlatOpposedProperties properties,
										Line3 [] traceElements)
		{
			if (traceElements == null)
				return;

			if (properties == null || visualizationObject == null)
				return;

			if (! IsSubTypeVisible (1))
				return;

			double radius = 0.0;
			Vector3 offset1 = new Vector3 (0.0, properties.ProfileHeightH/2, properties.ProfileWidthH/2);
			Vector3 offset2 = new Vector3 (0, properties.FieldSize.y - offset1.y * 2.0, 0.0);

			SolidCollList solids = new SolidCollList ();

			foreach (Line3 line in traceElements)
			{
				Line3List segments = new Line3List ();
				Vector3 diff = line.p2 - line.p1;
				Vector3 segStart1 = new Vector3 (line.p1.x, line.p1.y, 0.0) + offset1;
				Vector3 segStart2 = segStart1 + diff;
				Vector3 segStart3 = segStart1 + offset2;
				Vector3 segStart4 = segStart3 + diff;

				Line3 l1 = new Line3 (segStart1, segStart2);
				Line3 l2 = new Line3 (segStart3, segStart4);

				segments.Add (l1);
				segments.Add (l2);

				foreach (Line3 segment in segments)
				{
					Solid solid = properties.CreateProfileSolid (segment, radius);

					if (solid != null)
						solids.Add (solid);
				}
			}

			foreach (Solid solid in solids)
			{
				ISceneNode node = solid.VisualizationObject (visualizationMaterials);

				visualizationObject.AddChild (node);
			}
		}

		protected override void	RebuildVisuObject()
		{
			SolarModulRowProperties thisProperties = RowProps;
			
			if (thisProperties == null || visualizationObject == null)
				return;

			// Nothing is rebuilt while the visualization still has children, so it must be emptied
			// for a rebuild to take effect.
			if (visualizationObject.ChildCount > 0)
				return;

			BaseSolarArea areaElement = ParentAreaElement;

			if (areaElement == null)
				return;

			SolarAreaProperties areaProps = areaElement.Props;

            if (areaProps == null)
                return;


            GenericFlatOpposedProperties properties =
				areaElement.IPlantProperties as GenericFlatOpposedProperties;

			if (properties == null)
				return;

			GenericFlatOpposedGrid grid = areaProps.Grid as GenericFlatOpposedGrid;

			if (grid == null)
				return;

			replacement2D.Clear();

			int countX = grid.FieldCountX;
			int countY = grid.FieldCountY;

			if (countX == 0 || countY == 0)
				return;

			// RowIndex also indexes GridRows below, so row indices beyond the grid are skipped.
			if (thisProperties.RowIndex >= countY)
				return;

			GridRow row = grid.GridRows[thisProperties.RowIndex];		
			double angle = 0.0;
			ISceneNode node = properties.SolarModule;
			// The shift along y before tilting is half the module's bounds depth, or half its
			// width when vertical orientation turns it a quarter turn. The prototype node is only
			// read here; each placement uses a clone.
			double dstOffset = node.WorldBounds.BoxDepth * 0.5;

			if (properties.ModuleOrientation == eModuleOrientation.Vertical)
			{
				angle = System.Math.PI / 2;
				dstOffset = node.WorldBounds.BoxWidth * 0.5;
			}

			// Modules are raised by the profile height so they rest on the profiles; ModuleSlope
			// is in degrees.
			double h = properties.ProfileHeightH;
			Matrix4 mat1 = Matrix4.Translation(0, 0, 0.5 * node.WorldBounds.BoxHeight) *
				Matrix4.RotationZ(angle) * 
				Matrix4.Translation(0, dstOffset, 0) *
				Matrix4.RotationX(-properties.ModuleSlope * System.Math.PI / 180.0);

			// The second copy is the first turned half a turn about a vertical axis through y =
			// 2·dstOffset·cos(slope) + RidgeDistance/2. For a module 1.0 deep at 10° with
			// RidgeDistance 0.2, that axis lies near y 1.085.
			Matrix4 mat2 = Matrix4.Translation(0, 0, 0.5 * node.WorldBounds.BoxHeight) *
				Matrix4.RotationZ(angle) * 
				Matrix4.Translation(0, dstOffset, 0) *
				Matrix4.RotationX(-properties.ModuleSlope * System.Math.PI / 180.0) *
				Matrix4.Rotation (new Vector3 (0, 2 * dstOffset * System.Math.Cos (properties.ModuleSlope * System.Math.PI / 180.0) + properties.RidgeDistance/2, 0),
				Vector3.unitZ, System.Math.PI);

			for (int x=0; x < countX; ++x)
			{
				int y = thisProperties.RowIndex;

				if (grid.Fields[x, y].PlaceModule == false)
					continue;

				Vector2 point = grid.GetGridFieldPoint (x, y);

				// Half a field down in y is the same baseline the grid uses for this row's trace
				// lines.
				point.y -= 0.5 * properties.FieldSize.y;

				node = ((ISceneNode) properties.SolarModule.Clone()); 
				Matrix4 mat = mat1 * Matrix4.Translation(point.x, point.y, h);

				node.LocalTransform.Transform(mat);

				V2DObjectList v2dObjsReadOnly = (V2DObjectList) GenericFlatOpposedElement.ModuleOutline.Clone();
				v2dObjsReadOnly.Transform(mat);

                foreach (V2DObject v2dObj in v2dObjsReadOnly)
				{
					// Assignable fields draw with the module line style and others with the system
					// style; the second copy is marked the same way.
					v2dObj.LineProps = grid.Fields [x, thisProperties.RowIndex].IsAssignable ? areaProps.ModuleLineProps : areaProps.SystemLineProps;
				}

				visualizationObject.AddChild(node);
				replacement2D.AddRange(v2dObjsReadOnly);

				ISceneNode node2 = ((ISceneNode) properties.SolarModule.Clone());
				Matrix4 mat_2 = mat2 * Matrix4.Translation(point.x, point.y, h);
				
				node2.LocalTransform.Transform(mat_2);

                V2DObjectList v2dObjsReadOnly2 = (V2DObjectList) GenericFlatOpposedElement.ModuleOutline.Clone();
				v2dObjsReadOnly2.Transform(mat_2);

				foreach (V2DObject v2dObj in v2dObjsReadOnly2)
				{
					v2dObj.LineProps = grid.Fields [x, thisProperties.RowIndex].IsAssignable ? areaProps.ModuleLineProps : areaProps.SystemLineProps;
				}

				visualizationObject.AddChild(node2);
				replacement2D.AddRange(v2dObjsReadOnly2);
			}

			// AxisCoords is null for a row without modules, and BuildProfiles then adds nothing.
			BuildProfiles (properties, row.AxisCoords);

			visualizationObject.TransformControl.SetTransform (grid.LocalToWorldTransformation);
			replacement2D.Transform (grid.LocalToWorldTransformation);
		}

		#endregion

		internal static string		PrefixText = "";
		internal static string		SuffixText = "";
	}
}
