/*
 * Represents one row of solar modules inside a parent solar area, and works only when that area's
 * grid is a GridFlex. Rebuild derives the row contour by clipping the grid row's bounds against
 * the grid's local contour and then moving the result into world space. GetVisualizationObject
 * creates a group node on demand, and RebuildVisuObject fills it with cloned module and tray
 * templates while also filling a matching 2D replacement list that the top view draws instead of a
 * projected mesh. When the row's distance settings are edited, UpdateTree copies them up to the
 * parent grid and the area's row properties, then raises the area's AreaRebuilded handler so the
 * area rebuilds.
 */
namespace Torvolio.PlugIns.SolarPlants.Flat.Flex
{
	using System;
	using System.Runtime.Serialization;
	using System.Windows.Forms;

	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.RoofPanels;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyCore.Graphics3D;
	using Torvolio.CyCore.Hatchures;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyCore.V2D;
	using Torvolio.CyGUI;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.PrilaZo;
	using Torvolio.PrilaZo.Attributes;
	using Torvolio.CyVisu.Public;

	using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
	using Torvolio.PlugIns.SolarPlants.Flat.Internals;
	using Torvolio.PlugIns.SolarPlants.Resources;

	[Serializable]
	public class SolarModulRowElement : AECElement, ICustomTaskProvider, IAECTreeElement
	{
		/// <summary>
		/// Raised at the end of FinalizeUpdate, after the base class has finished, with a null
		/// event argument.
		/// </summary>
		public EventHandler RowRebuilded;

		/// <summary>
		/// Added to system indices in GetDisplaySystemIndex and passed to GetDisplayText when
		/// labels are drawn; it is set through the internal DisplaySystemIndexOffset property.
		/// </summary>
		protected int displaySystemIndexOffset;
		protected int displaySystemSetIndexOffset;

		/// <summary>
		/// Holds 2D linework built by RebuildVisuObject alongside the 3D children and already
		/// transformed to world coordinates; only RebuildVisuObject clears it, so it keeps its
		/// content while the visualization node still has children.
		/// </summary>
		protected readonly V2DObjectList replacement2D = new V2DObjectList();

		/// <summary>
		/// The properties are added only when not null; without them, most members return early
		/// because RowProps is null.
		/// </summary>
		public SolarModulRowElement(Document doc, SolarModulRowProperties props) : base(doc)
		{
			if (props != null) objectProps.Add(props);
			this.ObjectFlags |= BaseObjectFlags.InTree;
		}

		/// <summary>
		/// Used by both Clone and CloneUndo.
		/// </summary>
		public SolarModulRowElement(SolarModulRowElement source) : base(source)
		{
		}

		/// <summary>
		/// InTree is added only when the deserialized flags are zero, so any stored non-zero flag
		/// set is kept as it is.
		/// </summary>
		public SolarModulRowElement(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			if (this.ObjectFlags == 0) this.ObjectFlags |= BaseObjectFlags.InTree;
		}

		public override void FinalizeUpdate(bool initializeResult)
		{
			base.FinalizeUpdate(initializeResult);

			if (RowRebuilded != null)
				RowRebuilded(this, null);
		}

		/// <summary>
		/// Without dialog arguments the contour is rebuilt. OK rebuilds the solid geometry and
		/// creates a new visualization object, Apply only updates the existing one, and any other
		/// reason does nothing beyond the base handling.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			if (eventArgs == null || eventArgs.EventArgs == null)
			{
				Rebuild(false);
				return;
			}

			switch (eventArgs.EventArgs.Reason)
			{
				case DialogChangeReason.OK:
				{
					ConstructSolidGeometry();
					visualizationObject = this.CreateVisualizationObject();
					break;
				}
				case DialogChangeReason.Apply:
				{
					UpdateVisualizationObject();
					break;
				}
			}
		}

		/// <summary>
		/// Null when the parent is not a BaseSolarArea; most methods here stop early in that case.
		/// </summary>
		public BaseSolarArea ParentAreaElement
		{
			get { return Parent as BaseSolarArea; }
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			BaseSolarArea solarArea = ParentAreaElement;
			if (solarArea == null) return;

			// One above the area's priority, so the row is drawn over its area.
			this.DrawingPriority = solarArea.DrawingPriority + 1;

			SolarAreaProperties areaProps = solarArea.Props;
			if (areaProps == null) return;

			SolarModulRowProperties rowProps = RowProps;
			if (rowProps == null) return;

			ISceneNode visu_3d = this.GetVisualizationObject();

			if (viewMan is ViewManTopView)
			{
				// In top view a missing contour is rebuilt first; the section branch has no such
				// step.
				if (rowProps.Contour == null)
					Rebuild(false);

				viewMan.InsertPoly3Ex(this, rowProps.Contour,
					areaProps.AreaLineProps, HatchFillProperties.Empty,
					V2DObjectBehaviorFlags.SelectableByDrawingLayer | V2DObjectBehaviorFlags.HighlightableByDrawingLayer | V2DObjectBehaviorFlags.MoveableToLayer);

				// The precomputed 2D replacement is used when present; otherwise the 3D group is
				// projected as a mesh using the inverse of the view transform.
				if (replacement2D.Count > 0)
					viewMan.InsertV2DObjectList(this, replacement2D);
				else if (visu_3d != null && visu_3d.ChildCount > 0)
				{
					Matrix4 m = viewMan.Transform.Inverse();
					var obj = new V2DMeshObject(visualizationObject, this.visualizationObject.GetWorldPosition(), m, BMeshObject.MeshLineProps, V2DObjectBehaviorFlags.SelectableByDrawingLayer | V2DObjectBehaviorFlags.HighlightableByDrawingLayer | V2DObjectBehaviorFlags.MoveableToLayer, viewMan.RepresentationFlags);
					viewMan.InsertV2DObject(this, obj);
				}

				// Position labels are drawn only in top view.
				Insert2DRepLabels(viewMan);
			}
			else if (viewMan is ViewManSection)
			{
				viewMan.InsertPoly3Ex(this, rowProps.Contour,
					areaProps.AreaLineProps, HatchFillProperties.Empty,
					V2DObjectBehaviorFlags.SelectableByDrawingLayer | V2DObjectBehaviorFlags.HighlightableByDrawingLayer | V2DObjectBehaviorFlags.MoveableToLayer);

				if (visu_3d != null && visu_3d.ChildCount > 0)
					((ViewManSection) viewMan).InsertMeshObject(this, visualizationObject, BMeshObject.MeshLineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.SelectableByDrawingLayer | V2DObjectBehaviorFlags.HighlightableByDrawingLayer  | V2DObjectBehaviorFlags.MoveableToLayer);
			}
		}

		/// <summary>
		/// Exceptions are logged rather than passed to the caller; selection and highlight state
		/// are copied onto the node before it is inserted.
		/// </summary>
		public override void Insert3DRep(ViewMan3D viewMan)
		{
			try
			{
				ISceneNode visu_obj = GetVisualizationObject();
				if (visu_obj != null)
				{
					visu_obj.Selected = objectSelected;
					visu_obj.Highlighted = objectHighlighted;
					viewMan.InsertVisualizationObject(this, visu_obj);
				}
			}
			catch (Exception x)
			{
				Logging.Log(this, x);
			}
		}

		/// <summary>
		/// Only the first contour is used; for a section view it is first mapped into view
		/// coordinates, and other views fall back to the base result.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			SolarModulRowProperties rowProps = RowProps;

			if( rowProps != null && rowProps.Contour.ContourCount > 0 )
				if( viewMan == null || viewMan is ViewManTopView )
					return new Poly2( rowProps.Contour[0], Torvolio.CyMath.Util.AxisType.Z );
				else if( viewMan is ViewManSection )
					return new Poly2( viewMan.WCtoViewManC( rowProps.Contour[0] ), Torvolio.CyMath.Util.AxisType.Z );

			return base.GetPoly2D(viewMan);
		}

		/// <summary>
		/// Any modification that includes a flag from SharableModifications is refused; all others
		/// are allowed.
		/// </summary>
		public override bool IsMutableBy(Torvolio.CyCore.Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.SharableModifications))
				return false;

			return true;
		}

		/// <summary>
		/// Contour edits, moves and deletes are held to the plane of the row's contour.
		/// </summary>
		public override Torvolio.CyCore.Tools.ToolConstraint GetMutationConstraint(Tool tool,
			Torvolio.CyCore.Modifications modification)
		{
			SolarModulRowProperties rowProps = RowProps;

			if (rowProps != null &&
				FlagSet.AnyFlagsSet(modification, Modifications.Contour | Modifications.Movable | Modifications.Delete))
			{
				return new Torvolio.CyCore.Tools.ToolConstraintPlane(rowProps.Contour.GetPolygonPlane());
			}

			return base.GetMutationConstraint(tool, modification);
		}

		/// <summary>
		/// The clone gets a fresh GUID, while CloneUndo keeps whatever GUID the copy constructor
		/// leaves.
		/// </summary>
		public override object Clone()
		{
			return new SolarModulRowElement(this) { objectGuid = Guid.NewGuid() };
		}

		/// <summary>
		/// Under a BaseSolarArea, and for any reason other than None, rebuilds are delegated to the
		/// parent area, while undo, update and update-data stay with the row and the
		/// transformed-tree delegate is cleared.
		/// </summary>
		public override void InitDelegates(TreeMutationReason reason)
		{
			BaseSolarArea parent = FindParent(typeof (BaseSolarArea)) as BaseSolarArea;

			if (parent != null)
			{
				if (reason == TreeMutationReason.None)
					base.InitDelegates(reason);
				else
				{
					Tree.SetUndoEntryDelegate = this;
					Tree.SetUpdateDelegates = this;
					Tree.SetRebuildDelegates = parent;
					Tree.SetTransformedTreeDelegate = null;
					Tree.SetGetUpdateDataDelegate = this;
				}
			}
			else
				base.InitDelegates(reason);
		}

		/// <summary>
		/// Copies the row's common-distance settings to the parent grid and the area's row
		/// properties, then fires AreaRebuilded. The base UpdateTree runs in finally, so it still
		/// runs when this copying throws; such exceptions are logged at Debug level with their
		/// stack trace only.
		/// </summary>
		public override void UpdateTree(global::Torvolio.CyCore.Document.UndoMode undoMode, object updateData,
			bool reactive, bool replace, bool sendEvents)
		{
			try
			{
				BaseSolarArea parent = Parent as BaseSolarArea;
				if (parent != null)
				{
					// until now we only support SSA_GRID_OPTIMIZEFLEX
					GridFlex gridFlex = parent.Props.Grid as GridFlex;
					if (gridFlex != null)
					{
						// The grid always receives DistanceToNext as the common distance, but the
						// area's row properties receive it only when UseCommonRowDistance is set.
						gridFlex.UseCommonRowDistance = RowProps.UseCommonRowDistance;
						gridFlex.TheCommonRowDistance = RowProps.DistanceToNext;
					}

					SolarModulRowProperties rowProps = parent.RowProperties;
					if (rowProps != null)
					{
						rowProps.UseCommonRowDistance = RowProps.UseCommonRowDistance;
						if (RowProps.UseCommonRowDistance)
							rowProps.DistanceToNext = RowProps.DistanceToNext;
					}

					if (parent.AreaRebuilded != null)
						// Trigger area element rebuild incl. row tree
						parent.AreaRebuilded(parent, new EventArgs());
				}
			}
			catch (Exception x)
			{
				Logging.Log(this, x.StackTrace, LoggingType.Debug);
			}
			finally
			{
				base.UpdateTree(undoMode, updateData, reactive, replace, sendEvents);
			}
		}

		/// <summary>
		/// Empty virtual hook that derived rows may override.
		/// </summary>
		public virtual void RebuildTree(AECElement sender, object data)
		{
		}

		public override object CloneUndo()
		{
			return new SolarModulRowElement(this);
		}

		/// <summary>
		/// Any case other than Plural and Genitive, including Singular, falls through to the
		/// singular string.
		/// </summary>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Plural:
				{
					return Resources.Strings.strSolarRowElementPlural;
				}
				case TypeNameCase.Genitive:
				{
					return Resources.Strings.strSolarRowElementGenitive;
				}
				default:
					{
					return Resources.Strings.strSolarRowElementSingular;
				}
			}
		}

		/// <summary>
		/// The node is created once and carries the element's GUID. Rebuild disposes it, so the
		/// next call creates and fills a new one. LockDispose is set after RebuildVisuObject has
		/// added the children.
		/// </summary>
		public override ISceneNode GetVisualizationObject()
		{
			if (visualizationObject == null)
			{
				visualizationObject = SceneManager.CreateGroupNode();
				visualizationObject.GUID = objectGuid;

				RebuildVisuObject();

				visualizationObject.Selectable = true;

				visualizationObject.LockDispose = true;
			}

			return visualizationObject;
		}

		/// <summary>
		/// The contour is rebuilt after the base reconstruction.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();

			Rebuild(false);
		}

		/// <summary>
		/// Every reshape modification is allowed.
		/// </summary>
		public bool IsModifiableBy(ReshapeModifications modification)
		{
			return true;
		}

		/// <summary>
		/// Returns the first contour as a Poly3, or null when there are no properties or no
		/// contours.
		/// </summary>
		public IGeo3D GeometricData
		{
			get
			{
				SolarModulRowProperties props = RowProps;

				if (props == null || props.Contour.ContourCount == 0) return null;
				else return new Poly3(props.Contour[0]);
			}
		}

		/// <summary>
		/// Plane of the first contour, or null when there are no row properties.
		/// </summary>
		public Plane ReshapePlane
		{
			get
			{
				SolarModulRowProperties props = RowProps;
				
				if (props == null) return null;
				else return props.Contour[0].GetPolygonPlane();
			}
		}

		/// <summary>
		/// Adds, for each corner of the first contour, the vector from that corner to the contour's
		/// center. For example, center (1,1,0) and corner (0,0,0) give (1,1,0). Returns false when
		/// nothing was added.
		/// </summary>
		public override bool AddToggleOffsets(Vector3List toggleOffsets, Torvolio.CyCore.Modifications modification)
		{
			SolarModulRowProperties rowProps = RowProps;
			if (rowProps == null || rowProps.Contour.ContourCount == 0) return false;

			Vector3 centerPos = rowProps.Contour.Contours[0].GetCenter();
			foreach (Vector3 cornerPos in rowProps.Contour.Contours[0].Points)
				toggleOffsets.Add(centerPos - cornerPos);

			return true;
		}

		/// <summary>
		/// Adds exactly one task, which opens the parent area's dialog.
		/// </summary>
		public bool AddCustomTasks(CustomTaskList customTasks)
		{
			if (customTasks == null)
				throw new BaseArgumentNullException("customTasks");

			customTasks.Add(new CustomTask(
				Resources.Strings.mnuChangeSolarArea,
				OnChangeSolarArea,
				Shortcut.None));

			return true;
		}

		/// <summary>
		/// The dialog runs between InitializeUpdate and FinalizeUpdate. Because of finally,
		/// FinalizeUpdate, and with it RowRebuilded, also runs after the early return on OK.
		/// </summary>
		private void OnChangeSolarArea(object sender, EventArgs e)
		{
			if (RowProps == null) return;

			bool updateResult = InitializeUpdate();

			try
			{
				BaseSolarArea solarArea_ = ParentAreaElement;
				if (solarArea_ != null)
				{
					if (solarArea_.ShowDialog() == DialogResult.OK)
						return;
				}
				else
					MessageBox.Show(Resources.Strings.msgCannotApplyChanges);
			}
			finally
			{
				FinalizeUpdate(updateResult);
			}
		}

		#region IAECTreeElement members

		/// <summary>
		/// Looked up by type in objectProps on every access; null when the element has no
		/// SolarModulRowProperties.
		/// </summary>
		[AssignableProperty(typeof(Torvolio.CaltaRa.ResourceHelper), "strCommonProps", AssignablePropertyType.Accessor)]
		public SolarModulRowProperties RowProps
		{
			get
			{
				return objectProps.GetTypedObject(typeof (SolarModulRowProperties)) as SolarModulRowProperties;
			}
		}

		#endregion

		internal int DisplaySystemIndexOffset
		{ 
			get { return displaySystemIndexOffset; }
			set { displaySystemIndexOffset = value; }
		}

		internal int DisplaySystemSetIndexOffset
		{ 
			get { return displaySystemSetIndexOffset; }
			set { displaySystemSetIndexOffset = value; }
		}

		/// <summary>
		/// Before the dialog opens, the row takes UseCommonRowDistance and the distance list from
		/// the parent's flex grid, so the page shows the grid's values; UpdateTree later copies
		/// edits back.
		/// </summary>
		public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
		{
			BaseSolarArea parent = FindParent(typeof (BaseSolarArea)) as BaseSolarArea;

			if (parent != null)
			{
				// until now we only support SSA_GRID_OPTIMIZEFLEX
				GridFlex gridFlex = parent.Props.Grid as GridFlex;
				if (gridFlex != null)
				{
					RowProps.UseCommonRowDistance = gridFlex.UseCommonRowDistance;
					RowProps.DialogDistanceList = gridFlex.GetDialogDistanceList();
				}
			}

			return base.PreparePageDialog(args);
		}

		/// <summary>
		/// Disposes the visualization first, so the next GetVisualizationObject builds new
		/// geometry. The contour is then computed from the grid and left unchanged when properties,
		/// area or flex grid are missing.
		/// </summary>
		public void Rebuild(bool contourChanged)
		{
			this.DisposeVisualizationObject(false);

			SolarModulRowProperties rprops = RowProps;
			if (rprops == null) return;

			BaseSolarArea area = ParentAreaElement;
			if (area == null) return;

			GridFlex flex = area.Props.Grid as GridFlex;
			if (flex == null) return;

			Poly2 rowBounds = flex.GetGridRowBounds(rprops.RowIndex).CreatePolygon();

			Poly2Ex shadeArea = flex.LocalContour;

			// The row's bounding rectangle is intersected with the grid's local contour; a null or
			// empty result leaves an empty contour.
			Poly2Ex rowIntersect = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, shadeArea, new Poly2Ex(rowBounds));

			if (rowIntersect != null && rowIntersect.ContourCount > 0)
				rprops.Contour = new Poly3Ex(rowIntersect, 0.0);
			else 
				rprops.Contour = new Poly3Ex();

			rprops.Contour.Transform(flex.MatLocal2World);
		}


		#region IAecTreeElement Members

		/// <summary>
		/// Returns the display string of the specified child element.
		/// </summary>
		public string GetChildText(AECElement childElement)
		{
			return "";
		}

		#endregion

		#region IGridDispObject members

		/// <summary>
		/// Display numbers are one-based and offset, e.g. offset 10 and index 0 give 11.
		/// </summary>
		public int GetDisplaySystemIndex(int systemIndex)
		{
			return displaySystemIndexOffset + systemIndex + 1;
		}

		public int GetDisplaySystemSetIndex(int systemSetIndex)
		{
			return displaySystemSetIndexOffset + systemSetIndex + 1;
		}

		#endregion

		/// <summary>
		/// Two labels are drawn per placed field of this row. A visible Form is needed because text
		/// boxes are measured with a Graphics created from it, and that Graphics is disposed in
		/// finally.
		/// </summary>
		protected virtual void Insert2DRepLabels(ViewMan2D viewMan2D)
		{
			SolarModulRowProperties rowProps = RowProps;
			if( rowProps == null ) return;

			BaseSolarArea area = ParentAreaElement;
			if( area == null ) return;

			SolarAreaProperties areaProps = area.Props;
			if( areaProps == null ) return;

			GridFlex gridFlex = areaProps.Grid as GridFlex;
			if( gridFlex == null ) return;

			var view = viewMan2D.View as System.Windows.Forms.Form;
			if( view == null || !view.Visible )
				return;

			System.Drawing.Graphics g = view.CreateGraphics();
			try
			{
				int fc_x = gridFlex.FieldCountX;
				int fc_y = gridFlex.FieldCountY;

				if( fc_x > 0 && fc_y>0  )
				{
					for( int i = 0; i < fc_x; i++ )
					{
						int j = rowProps.RowIndex;

						if( gridFlex.Fields[i, j].PlaceModule )
						{
							// The base number is twice PositionNumber. An assignable field adds
							// one for the first label and one more for the second, so
							// PositionNumber 3 gives 7 and 8 when assignable, and 6 and 6 when
							// not.
							int pos_number = gridFlex.Fields[i, j].PositionNumber * 2;

							if( gridFlex.Fields[i, j].IsAssignable )
								++pos_number;

							// The first label passes the inverted SwapEastWest and takes its
							// position from GetGridFieldTextPos with true; the second passes
							// SwapEastWest unchanged and uses false.
							string str1 = gridFlex.Fields[i, j].GetDisplayText(pos_number, !gridFlex.SwapEastWest,
								displaySystemSetIndexOffset, displaySystemIndexOffset);

							double angle = 0.0, stretch_factor = 0.0;

							// A label is inserted only when RetrieveTextBox returns true; that
							// call fills in the angle and stretch factor used for the text.
							if (SolarPlants.RetrieveTextBox(g, areaProps.Font, areaProps.TextData, str1, ref angle, ref stretch_factor))
							{
								Vector3 pos1 = new Vector3(areaProps.Grid.GetGridFieldTextPos(i, j, true));
								pos1.Transform(areaProps.Grid.LocalToWorldTransformation);

								viewMan2D.InsertText(this, pos1, str1,
									areaProps.Font, angle, stretch_factor, areaProps.TextData,
									V2DObjectBehaviorFlags.SelectableByDrawingLayer | V2DObjectBehaviorFlags.HighlightableByDrawingLayer, 
									DrawingPriority);
							}

							if (areaProps.Grid.Fields[i, j].IsAssignable)
								pos_number++;

							string str2 = areaProps.Grid.Fields[i, j].GetDisplayText(pos_number, 
								areaProps.Grid.SwapEastWest, displaySystemSetIndexOffset, displaySystemIndexOffset);

							double angle2 = 0.0, stretch_factor2 = 0.0;

							if (SolarPlants.RetrieveTextBox(g, areaProps.Font, areaProps.TextData, str2, ref angle2, ref stretch_factor2))
							{
								Vector3 pos2 = new Vector3(gridFlex.GetGridFieldTextPos(i, j, false));
								pos2.Transform(areaProps.Grid.LocalToWorldTransformation);

								viewMan2D.InsertText(this, pos2, str2,
									areaProps.Font, angle2, stretch_factor2, areaProps.TextData,
									V2DObjectBehaviorFlags.SelectableByDrawingLayer | V2DObjectBehaviorFlags.HighlightableByDrawingLayer,
									DrawingPriority);
							}
						}
					}
				}
			}
			finally
			{
				g.Dispose();
			}
		}

		/// <summary>
		/// The ChildCount guard keeps children from being added twice to a node that is already
		/// filled. All placement is done in grid-local coordinates, and the whole result is moved
		/// to world space at the end.
		/// </summary>
		protected virtual void RebuildVisuObject()
		{
			SolarModulRowProperties rowProps = RowProps;
			if (rowProps == null || visualizationObject == null || visualizationObject.ChildCount > 0)
				return;

			BaseSolarArea area = ParentAreaElement;
			if (area == null) return;

			SolarAreaProperties areaProps = area.Props;
			if (areaProps == null) return;

			GridFlex flex = areaProps.Grid as GridFlex;
			if (flex == null) return;

			// load visu templates
			SolarPlants.EnsurePPOObjects();

			replacement2D.Clear();  // ini replacement2D

			int countXax = flex.FieldCountX;
			int countYax = flex.FieldCountY;

			if (countXax == 0 || countYax == 0) return;
			// Rows whose index is past the last grid row produce no geometry.
			if (rowProps.RowIndex > countYax-1) return;

			// When DefaultDirY is off, each module and tray is rotated 90° about Z before it is
			// moved to its grid point, so the rotation turns the object in place.
			Matrix4 m = null;
			if( !areaProps.DefaultDirY )
				m = Matrix4.RotationZ(Math.PI/2.0);

			for (int col = 0; col < countXax; col++)
			{
				int row = rowProps.RowIndex;
				if (flex.Fields[col, row].PlaceModule)
				{
					Vector2 gfPoint = flex.GetGridFieldPoint(col, row);
					// The BL template is chosen when ModuleType ends in "BL"; otherwise the
					// standard module template is used.
					ISceneNode modNode =
						areaProps.ModuleType.EndsWith("BL")
							? (ISceneNode)SolarPlants.solarModuleBL.Clone()
							: (ISceneNode) SolarPlants.solarModule.Clone();

					var repl = (V2DObjectList) SolarPlants.solarModuleV2.Clone();

					if (m != null)
					{
						modNode.LocalTransform.Transform(m);
						repl.Transform(m);
					}

					// The module is moved to its field point and lifted by half its bounding-box
					// height.
					modNode.LocalTransform.Move(gfPoint.x, gfPoint.y, 0.5 * modNode.WorldBounds.BoxHeight);
					repl.Translate(new Vector2(gfPoint.x, gfPoint.y));

					// Linework of assignable fields uses ModuleLineProps; that of other fields
					// uses SystemLineProps.
					foreach (Torvolio.CyCore.V2D.V2DObject v2dObj in repl)
					{
						if (flex.Fields[col, row].IsAssignable)
						{
							v2dObj.LineProps = areaProps.ModuleLineProps;
						}
						else
						{
							v2dObj.LineProps = areaProps.SystemLineProps;
						}
					}

					visualizationObject.AddChild(modNode);
					replacement2D.AddRange(repl);
				}
			}

			// The loop runs up to and including countXax, which covers one more node column than
			// there are field columns.
			for (int col = 0; col <= countXax; col++)
			{
				int row = rowProps.RowIndex;
				if (flex.Nodes[col, row].PlaceAnyTray)
				{
					Vector2 gnPoint = flex.GetGridNodePoint(col, row);
					ISceneNode trayNode = (ISceneNode) SolarPlants.solarTray.Clone();
					var repl = (V2DObjectList) SolarPlants.solarTrayV2.Clone();

					double dx = 0.0;
					double dy = 0.0;

					// An end tray is shifted half its depth along Y, and a left or right flag
					// shifts it half its width along X. The later check wins when both flags in a
					// pair are set. The shift is applied before the rotation, so it follows the
					// tray's own axes.
					if (flex.Nodes[col, row].PlaceEndTrayAtStart)
						dy = 0.5*trayNode.WorldBounds.BoxDepth;
					if (flex.Nodes[col, row].PlaceEndTrayAtEnd)
						dy = -0.5*trayNode.WorldBounds.BoxDepth;

					if (flex.Nodes[col, row].MoveTrayLeft)
						dx = -0.5*trayNode.WorldBounds.BoxWidth;
					if (flex.Nodes[col, row].MoveTrayRight)
						dx = 0.5*trayNode.WorldBounds.BoxWidth;

					if( !Util.NearZero(dx) || !Util.NearZero(dy) )
					{
						trayNode.LocalTransform.Move(dx, dy, 0.0);
						repl.Translate(new Vector2(dx, dy));
					}

					if (m != null)
					{
						trayNode.LocalTransform.Transform(m);
						repl.Transform(m);
					}

					trayNode.LocalTransform.Move(gnPoint.x, gnPoint.y, 0.5*trayNode.WorldBounds.BoxHeight);
					repl.Translate(new Vector2(gnPoint.x, gnPoint.y));

					visualizationObject.AddChild(trayNode);
					replacement2D.AddRange(repl);
				}
			}

			// The group node and the 2D list receive the same local-to-world transform, so both
			// representations line up.
			visualizationObject.TransformControl.SetTransform(flex.LocalToWorldTransformation);
			replacement2D.Transform(flex.LocalToWorldTransformation);
		}

		#region IToolTipProviderObject members

		/// <summary>
		/// Builds HTML-style tooltip text. Plant details appear only when the grid has modules and
		/// the area's plant properties are FlatRoofBaseProperties.
		/// </summary>
		public override ObjectToolTipInfo GetToolTipInfo()
		{
			var toolTipInfo = new ObjectToolTipInfo();

			var toolTipText = new System.Text.StringBuilder(this.GetToolTipInfoObjectText());
			toolTipText.Append(",<br/>");
			toolTipText.Append(objectFoil != null ? objectFoil.NameExtended : "Error - base object without foil reference!");

			var areaProps = this.ParentAreaElement.Props;
			if (areaProps != null && areaProps.Grid.ModuleCntCommon > 0)
			{
				var roofBaseProps = this.ParentAreaElement.IPlantProperties as FlatRoofBaseProperties;
				if (roofBaseProps != null)
				{
					toolTipText.Append("<br/><br/>");

					toolTipText.Append(Resources.Strings.strToolTipMountingSystem + areaProps.Grid.PlantTypeName + "<br/>");
					toolTipText.Append(Resources.Strings.strToolTipModuleType + roofBaseProps.ModuleName + "<br/>");
					toolTipText.Append(Resources.Strings.strToolTipArea + Math.Round(areaProps.Contour[0].Area, 2).ToString() + "m²<br/>");
					toolTipText.Append(Resources.Strings.strToolTipModulesCount + areaProps.Grid.ModuleCntCommon.ToString() + "<br/>");
					toolTipText.Append(Resources.Strings.strToolTipModuleDimension + Math.Round(roofBaseProps.Height, 3).ToString() + "m * " + Math.Round(roofBaseProps.Width, 3).ToString() + "m * " + Math.Round(roofBaseProps.Depth, 3).ToString() + "m<br/>");
					toolTipText.Append(Resources.Strings.strTooltipModuleNominalPower + roofBaseProps.PeakPower.ToString() + " Wp<br/>");
					// Total power is the module count times the peak power divided by 1000, e.g.
					// 20 modules at 300 Wp give 6 kWp.
					toolTipText.Append(Resources.Strings.strToolTipNominalPowerOverall + Math.Round(((double)areaProps.Grid.ModuleCntCommon) * roofBaseProps.PeakPower / 1000.0, 2).ToString() + " kWp<br/>");
				}
			}

			IViewMap activeViewMap = Torvolio.CyCore.Application.ActiveViewMap;
			// The hint is added when the active view is 3D and its active foil is not this
			// element's foil.
			if (activeViewMap is ViewMap3D && activeViewMap.ActiveFoil != this.objectFoil)
			{
				toolTipText.Append(",<br/>");
				toolTipText.Append(Torvolio.CyCore.ResourceHelper.GetString("strHintActivateFoilIn3D"));
			}

			toolTipInfo.ToolTipText = toolTipText.ToString();

			return toolTipInfo;
		}

		#endregion
	}
}
