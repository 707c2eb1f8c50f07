/*
 * Runs an interactive copy of the current building of the settings' source document into the
 * target document. The constructor collects the copyable objects, derives a start point and a
 * convex outline, and picks a preview cursor. Mouse moves then turn the cursor position into a
 * horizontal translation, and a click or a terminating finish calls Copy. Copy rebuilds the
 * stories and foils in the target, copies each object, re-links surface areas to the copies of the
 * objects they reference, and moves the copies by the translation. objectsToCopy is shared state:
 * it first holds source objects and, after Copy refills it, the new copies.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.SceneGraph;
using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
	public class CopyBuildingTool : Tool
	{
		private readonly CopyBuildingSettings settings;

		private readonly BBuilding sourceBuilding;

		/// <summary>
		/// Filled by FindAllObjects; holds the source building's objects until Copy refills it with
		/// the objects of the target building.
		/// </summary>
		private readonly BaseObjectCollList objectsToCopy = new BaseObjectCollList();

		/// <summary>
		/// Changed in place, never replaced, so Translation always returns the same instance
		/// carrying the latest drag offset.
		/// </summary>
		protected readonly Vector3 translation = new Vector3();

		/// <summary>
		/// Null until a reference point is known; TransferPoint, SetStatusbarText and
		/// CalculateTranslation all branch on that.
		/// </summary>
		private Vector3 translationStart;

		public Vector3 StartPoint => translationStart;

		public Vector3 Translation => translation;

		public CopyBuildingTool(IViewMap viewMap, Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode, bool withReferencePoint, CopyBuildingSettings settings)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
			this.settings = settings;
			exclusivityMode = ExclusiveMode.eFull;
			// All setup below runs only when the tool works on an AEC foil; otherwise
			// sourceBuilding stays null and no cursor or options control is set here.
			BFoilAEC bFoilAEC = this.foil as BFoilAEC;
			startViewMap = viewMap;
			if (bFoilAEC != null)
			{
				BEnvironment environment = AECManager.GetEnvironment(settings.SourceDoc);
				sourceBuilding = environment.CurrentBuilding;
				FindAllObjects(sourceBuilding);
				BoundingBox boundingBox = new BoundingBox();
				// Constructional elements add their 3D scene bounds; other objects add their 2D
				// outline mapped to world coordinates, and only when the current view map is 2D.
				foreach (IBaseObject item in objectsToCopy)
				{
					BConstructionalElement bConstructionalElement = item as BConstructionalElement;
					if (bConstructionalElement != null)
					{
						ISceneNode visualizationObject = bConstructionalElement.GetVisualizationObject();
						if (visualizationObject != null)
						{
							IBounds worldBounds = visualizationObject.WorldBounds;
							boundingBox.AddBounds(worldBounds);
						}
						continue;
					}
					ViewMap2D viewMap2D = currentViewMap as ViewMap2D;
					if (viewMap2D != null)
					{
						BaseObject baseObject = item as BaseObject;
						Poly2 poly2D = baseObject.GetPoly2D(viewMap2D.ViewMan as ViewMan2D);
						if (poly2D != null && poly2D.PointCount > 0)
						{
							IBounds bounds = new BoundingBox();
							foreach (Vector2 point in poly2D.Points)
							{
								Vector3 vector = viewMap2D.ViewMan2D.ViewManCtoWC(new Vector3(point));
								bounds.AddPoint(vector.x, vector.y, vector.z);
							}
							boundingBox.AddBounds(bounds);
						}
					}
				}
				// The lowest z of the box becomes the start point's height, so a start point taken
				// from the 2D hull sits at the bottom of the building.
				Vector3 boxMin = boundingBox.BoxMin;
				Poly2 convexHull = GetConvexHull();
				// Without a reference point the start is fixed now at the hull centre; otherwise
				// the user clicks it first in TransferPoint and a cross cursor is shown until
				// then.
				if (!withReferencePoint && !boundingBox.Empty && convexHull != null)
				{
					translationStart = new Vector3(convexHull.GetCenter());
					translationStart.z = boxMin.z;
					lastTransferPoint = new Vector3(translationStart);
					// Within the same project the preview drags the objects themselves; for a new
					// or changed project it drags only the hull outline.
					this.cursor = ((!settings.NewProject && !settings.ChangeProject) ? (Torvolio.CyCore.Cursors.Cursor)new CursorBaseObject(this, objectsToCopy, translationStart) : new Torvolio.PlugIns.ConstructionalParts.Cursors.ContourCursor(this, objectsToCopy, translationStart, convexHull, 0.0));
				}
				else
				{
					this.cursor = new CursorStandard(this, CursorStandard.CursorType.eCross);
				}
				// convexHull can be null when no story outline and no element outline exists; this
				// loop is then skipped, as it is while the start point is unset.
				if (convexHull != null && !(translationStart == (Vector3)null))
				{
					foreach (Vector2 point2 in convexHull.Points)
					{
						// Each offset is start minus a hull vertex, so adding it in
						// CalculateTranslation makes the translation cursor minus that vertex.
						// Example: start (5,5,0), vertex (0,0) gives offset (5,5,0); a cursor at
						// (12,3,0) then gives translation (12,3,0).
						toggleOffsets.Add(translationStart - new Vector3(point2));
					}
				}
				// With a reference point the options control is created later, once the first
				// click sets the start.
				if (!withReferencePoint)
				{
					optionsControl = new ToolMoveBuildingOptionsControl(this, false, false, true);
					optionsControl.FocusMe = false;
				}
			}
		}

		protected override Result TransferPoint(Vector3 point)
		{
			// A click with no start point only records it from the current point and keeps the
			// tool running; any click after that copies and ends the tool. When the constructor
			// already fixed the start, the very first click copies.
			base.TransferPoint(point);
			UpdateAllViews(ViewUpdateReason.eNone);
			if (translationStart == (Vector3)null)
			{
				translationStart = new Vector3(currentPoint);
				optionsControl = new ToolMoveBuildingOptionsControl(this, false, false, true);
				optionsControl.FocusMe = false;
				cursor = new CursorBaseObject(this, objectsToCopy, translationStart);
				UpdateAllViews(ViewUpdateReason.eFull);
				return Result.eOk;
			}
			UpdateAllViews(ViewUpdateReason.eNone);
			Copy();
			return Result.eTerminateTool;
		}

		public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnMouseMove(sender, e, viewMap);
			// The translation follows every mouse move, so the DX and DY fields show the offset a
			// click would apply.
			CalculateTranslation(currentPoint);
			ToolMoveBuildingOptionsControl toolMoveBuildingOptionsControl = optionsControl as ToolMoveBuildingOptionsControl;
			if (toolMoveBuildingOptionsControl != null)
			{
				toolMoveBuildingOptionsControl.CurrentDX = translation.x;
				toolMoveBuildingOptionsControl.CurrentDY = translation.y;
			}
			return result;
		}

		public override void SetStatusbarText()
		{
			// Only the reference-point prompt is set here; once the start is known the status bar
			// is left as it is.
			if (translationStart == (Vector3)null)
			{
				Torvolio.CyCore.Application.StatusbarText = Torvolio.CyCore.ResourceHelper.GetString("strReferencePoint");
				return;
			}
		}

		public override void OnDeactivate(Result result)
		{
			base.OnDeactivate(result);
			UpdateAllViews(ViewUpdateReason.eSelection);
		}

		public override Result Finish(bool aborted)
		{
			Result result = base.Finish(aborted);
			// Copies only for a finish that is not aborted and whose result is of the terminating
			// kind; an abort returns the base result unchanged, anything else reports eOk.
			if (!aborted && ToolStack.Kind(result) == ToolStack.Kind(Result.eTerminateTool))
			{
				Copy();
			}
			if (aborted)
			{
				return result;
			}
			return Result.eOk;
		}

		/// <summary>
		/// Prefers the hull of every story's outline contours, flattened to z 0. If no story has an
		/// outline, it falls back to the 2D outlines of constructional elements in the source
		/// document's first top view. With neither, it returns null.
		/// </summary>
		private Poly2 GetConvexHull()
		{
			Poly2List poly2List = new Poly2List();
			for (int i = 0; i < sourceBuilding.Stories.Count; i++)
			{
				Poly2List outlineContours = sourceBuilding.Stories[i].GetOutlineContours();
				if (outlineContours != null && outlineContours.Count != 0)
				{
					poly2List.AddRange(outlineContours);
				}
			}
			Poly2 result = null;
			if (poly2List.Count > 0)
			{
				return new Poly2(new Poly3(poly2List.ConvexHull(), 0.0), AxisType.eZ);
			}
			ViewMan2D viewMan2D = null;
			foreach (IView view in settings.SourceDoc.Views)
			{
				if (view.ViewMap.ViewMan is ViewManTopView)
				{
					viewMan2D = (ViewMan2D)view.ViewMap.ViewMan;
					break;
				}
			}
			if (viewMan2D != null)
			{
				foreach (IBaseObject item in objectsToCopy)
				{
					if (item is BConstructionalElement bConstructionalElement)
					{
						poly2List.Add(bConstructionalElement.GetPoly2D(viewMan2D));
					}
					// A null outline is removed right after it was added, so nulls never reach
					// ConvexHull.
					if (poly2List.Count > 0 && poly2List[poly2List.Count - 1] == null)
					{
						poly2List.Remove(poly2List[poly2List.Count - 1]);
					}
				}
				if (poly2List.Count > 0)
				{
					return poly2List.ConvexHull();
				}
			}
			return result;
		}

		private void Copy()
		{
			StoryTransferProperties offsetInclusive = new StoryTransferProperties();
			// View managers stay off for the whole copy; flag records whether this call switched
			// them off, and only then does the finally block switch them back on.
			bool flag = settings.TargetDoc.DisableAllViewMans(ViewManEnableToggleFlags.None);
			try
			{
				// Every story, foil and object insertion up to CloseEntry falls under this single
				// undo entry.
				settings.TargetDoc.DocUndoManager.OpenEntry(UndoManager.UndoType.eRegisterExecution, Torvolio.CaltaRa.ResourceHelper.GetString("strBuildingSingular"));
				BEnvironment environment = AECManager.GetEnvironment(settings.TargetDoc);
				// A new project reuses the target's current building; otherwise a fresh building
				// is inserted without undo and registered with the environment.
				BBuilding bBuilding = settings.NewProject ? environment.CurrentBuilding : new BBuilding(settings.TargetDoc, environment);
				if (!settings.NewProject)
				{
					settings.TargetDoc.Insert(bBuilding, environment.Foil, Document.UndoMode.eNoUndo);
					environment.AddBuilding(bBuilding);
				}
				Dictionary<BaseObject, Guid> dictionary = new Dictionary<BaseObject, Guid>();
				foreach (BStory story in sourceBuilding.Stories)
				{
					// The properties are copied and reparented, so the new story keeps the source
					// level and settings but belongs to the target building.
					StoryProperties storyProperties = new StoryProperties();
					storyProperties.CopyValuesFrom(story.Props);
					storyProperties.Parent = bBuilding;
					BStory bStory = new BStory(settings.TargetDoc, bBuilding, storyProperties, storyProperties.Level, false);
					bBuilding.AddStory(bStory);
					settings.TargetDoc.Insert(bStory, bBuilding.Foil);
					foreach (IBaseObject storyFoil in story.Foils.BaseObjectList)
					{
						BFoil bFoil = (BFoil)storyFoil;
						WorkingPlane wp = new WorkingPlane("");
						// Each new foil's working plane sits at the source story's level.
						wp.PlanePoint.z = story.Level;
						BFoilAEC bFoilAEC = new BFoilAEC(settings.TargetDoc, bStory, bFoil.Name, wp);
						bStory.AddFoil(bFoilAEC);
						// Collected for the foil being copied.
						BaseObjectCollList oneWayReferences = sourceBuilding.CollectOneWayReferences(bFoil, offsetInclusive);
						GuidCollList dependentGuids = new GuidCollList();
						GuidCollList guidCollList = new GuidCollList();
						// Surface areas that reference other objects by guid; the objects they
						// reference need a mapping to their copies.
						List<BaseSurfaceArea> list = new List<BaseSurfaceArea>();
						foreach (IBaseObject item in objectsToCopy)
						{
							if (item is BaseSurfaceArea surfaceArea && surfaceArea.ReferencedGuids?.Count > 0)
							{
								list.Add(surfaceArea);
							}
						}
						foreach (IBaseObject item in objectsToCopy)
						{
							BaseObject sourceBaseObject = (BaseObject)item;
							if (sourceBaseObject.Foil != bFoil)
							{
								continue;
							}
							// Objects appended by CopyObjectToNewFoil land at index count and
							// after, so the first of them is taken as the copy. Example: a foil
							// holding 4 objects grows to 6; index 4 is the copy, and indices 4 and
							// 5 are checked for roofs.
							int count = bFoilAEC.BaseObjectList.Count;
							bBuilding.CopyObjectToNewFoil(sourceBaseObject, offsetInclusive, bFoilAEC, oneWayReferences, dependentGuids, guidCollList);
							if (count < bFoilAEC.BaseObjectList.Count)
							{
								IBaseObject key = bFoilAEC.BaseObjectList[count];
								// Only objects that some surface area refers to are mapped, from
								// the source object to the guid of its copy.
								if (list.FindAll((BaseSurfaceArea referring_area) => referring_area.ReferencedGuids.Contains(sourceBaseObject.ObjectGuid)).Count > 0)
								{
									dictionary.Add(sourceBaseObject, key.ObjectGuid);
								}
							}
							if (sourceBaseObject is BaseRoof)
							{
								for (int j = count; j < bFoilAEC.BaseObjectList.Count; j++)
								{
									BaseRoof baseRoof = bFoilAEC.BaseObjectList[j] as BaseRoof;
									if (baseRoof != null)
									{
										// Copied roofs, and the roofs inside copied merge groups,
										// are pointed at the new story instead of the source one.
										baseRoof.ParentStory = bStory;
									}
								}
							}
							if (!(sourceBaseObject is BaseRoofMergeGroup))
							{
								continue;
							}
							for (int k = count; k < bFoilAEC.BaseObjectList.Count; k++)
							{
								if (bFoilAEC.BaseObjectList[k] is BaseRoofMergeGroup baseRoofMergeGroup)
								{
									foreach (AECElement child in baseRoofMergeGroup.Children)
									{
										if (child is BaseRoof childRoof)
										{
											childRoof.ParentStory = bStory;
										}
									}
								}
							}
						}
						// The foil is inserted into the document only after it has been filled.
						settings.TargetDoc.Insert(bFoilAEC, null);
						foreach (IBaseObject copiedObject in new BaseObjectCollList(bFoilAEC.BaseObjectList))
						{
							// Copied measures are tied to the target document and their lines are
							// inserted without undo.
							if (copiedObject is BMeasure bMeasure)
							{
								bMeasure.Document = settings.TargetDoc;
								bMeasure.InsertLines(Document.UndoMode.None);
							}
						}
					}
				}
				settings.TargetDoc.DocUndoManager.CloseEntry();
				// From here on objectsToCopy holds the objects of the new building, not the source
				// ones.
				FindAllObjects(bBuilding);
				foreach (IBaseObject item in objectsToCopy)
				{
					if (!(item is BaseSurfaceArea baseSurfaceArea))
					{
						continue;
					}
					// Each reference still holding a source guid is redirected to the copy
					// recorded for that source object.
					for (int l = 0; l < baseSurfaceArea.ReferencedGuids.Count; l++)
					{
						Guid guid = baseSurfaceArea.ReferencedGuids[l];
						foreach (KeyValuePair<BaseObject, Guid> pair in dictionary)
						{
							if (pair.Key.ObjectGuid == guid)
							{
								baseSurfaceArea.UpdateReferencesAfterCopying(pair.Key, dictionary[pair.Key]);
							}
						}
					}
				}
				// One vector per object, each a separate instance of the current drag offset;
				// walls are reset along the way.
				Vector3List vector3List = new Vector3List();
				foreach (IBaseObject item in objectsToCopy)
				{
					if (item is BaseWall baseWall)
					{
						baseWall.Reset();
					}
					vector3List.Add(new Vector3(translation));
				}
				for (int m = 0; m < objectsToCopy.Count; m++)
				{
					if (objectsToCopy[m] is BaseSurfaceArea referringArea && referringArea.ReferencedGuids.Count > 0)
					{
						// Referring surface areas leave the move list; m-- keeps the loop from
						// skipping the element that shifts into this index.
						objectsToCopy.Remove(objectsToCopy[m--]);
					}
				}
				settings.TargetDoc.MoveObjects(objectsToCopy, vector3List, false);
				foreach (IBaseObject item in objectsToCopy)
				{
					if (item is BMeasure movedMeasure)
					{
						// Moved measures get their lines rebuilt: old lines removed, new ones
						// created from the moved geometry and inserted.
						movedMeasure.RemoveLines(Document.UndoMode.None);
						movedMeasure.CreateLines();
						movedMeasure.InsertLines(Document.UndoMode.None);
					}
				}
			}
			finally
			{
				if (flag)
				{
					// Re-enabling the views and marking the document modified apply to the tool's
					// own document, and also run when the copy throws.
					document.EnableAllViewMans(true);
				}
				document.IsModified = true;
			}
		}

		/// <summary>
		/// Clears objectsToCopy and refills it from every story and foil of the given building.
		/// Measure lines are left out unless includeMeasurements is true, guides are left out for a
		/// new or changed project, and AEC elements that are part of a tree are skipped. An object
		/// is kept only if it can be transformed and pasted, or created and deleted, and has no
		/// mutation parent for those modifications.
		/// </summary>
		private void FindAllObjects(BBuilding targetBuilding, bool includeMeasurements = false)
		{
			objectsToCopy.Clear();
			foreach (BStory story in targetBuilding.Stories)
			{
				foreach (IBaseObject foil in story.Foils.BaseObjectList)
				{
					foreach (IBaseObject baseObject in ((BFoil)foil).BaseObjectList)
					{
						BaseObject baseObject2 = (BaseObject)baseObject;
						if (includeMeasurements || !(baseObject2 is BMeasureLine))
						{
							if (baseObject2 is BGuide && (settings.NewProject || settings.ChangeProject))
							{
								continue;
							}
							AECElement aECElement = baseObject2 as AECElement;
							if (aECElement != null && aECElement.IsPartOfTree)
							{
								continue;
							}
							if (baseObject2.IsMutableBy(Modifications.eTransform | Modifications.ePaste) || baseObject2.IsMutableBy(Modifications.eCreation | Modifications.eDeletion))
							{
								if (baseObject2.GetMutationParent(Modifications.eCreation | Modifications.eDeletion | Modifications.ePaste | Modifications.eTransform) == null)
								{
									objectsToCopy.Add(baseObject2);
								}
							}
						}
					}
				}
			}
		}

		private void CalculateTranslation(Vector3 cursorPosition)
		{
			if (!(translationStart == (Vector3)null))
			{
				// z is zeroed so copies move only in plan. Example: start (2,3,0), cursor (7,9,1)
				// and a zero toggle offset give translation (5,6,0).
				translation.CopyValuesFrom(cursorPosition - translationStart + ToggleOffset);
				translation.z = 0.0;
			}
		}
	}
}
