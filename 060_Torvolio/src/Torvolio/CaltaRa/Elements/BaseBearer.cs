using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements
{
    [Serializable]
    public class BaseBearer : BaseWall
    {
        /// <summary>
        /// Constructs a new bearer from the given reference positions and level heights and assigns the given layer properties.
        /// </summary>
        /// <param name="doc">The Document for which the object is to be created.</param>
        /// <param name="parentNode">The parent AEC model node, or null.</param>
        /// <param name="p1">The start position of the bearer.</param>
        /// <param name="p2">The end position of the bearer.</param>
        /// <param name="ll">The height of the lower level references of the object.</param>
        /// <param name="ul">The height of the upper level references of the object.</param>
        /// <param name="propsList">The layer properties to be assigned to the new instance.</param>
        public BaseBearer (Document doc, IAECModelNode parentNode, Vector3 p1, Vector3 p2, double ll, double ul, IList propsList) : base (doc, parentNode, p1, p2, ll, ul, propsList)
        {
        }

        /// <summary>
        /// Constructs a new base bearer instance from the given initial values.
        /// </summary>
        /// <param name="p1">The first reference point.</param>
        /// <param name="p2">The second reference point.</param>
        /// <param name="ll">The height of the lower level references of the object.</param>
        /// <param name="ul">The height of the upper level references of the object.</param>
        /// <param name="props">The Wall Properties to be assigned to the new instance.</param>
        /// <param name="layout">The BaseLayoutProperties to be assigned to the new instance.</param>
        internal BaseBearer (Vector3 p1, Vector3 p2, double ll, double ul, BaseWallProperties props, BaseLayoutProperties layout) : base (p1, p2, ll, ul, props, layout)
        {
        }

        /// <summary>
        /// Creates a copy of the given BaseBearer object.
        /// </summary>
        /// <param name="source">Source instance.</param>
        public BaseBearer (BaseBearer source) : base (source)
        {
        }

        /// <summary>
        /// Deserializes a BaseBearer object from a stream.
        /// </summary>
        /// <param name="info">State information for the object.</param>
        /// <param name="context">The streaming context for this serialization.</param>
        protected BaseBearer (SerializationInfo info, StreamingContext context) : base (info, context)
        {
        }

        /// <summary>
        /// Gets a string to describe the item, e. g. to be written to a list box in a selection dialog.
        /// </summary>
        public override string ItemDescription
        {
            get
            {
                // Index 1 of the unit table is used as the building dimension unit; when it is
                // null the description carries no size.
                Unit buildingDimensionUnit = Torvolio.CyCore.Application.Settings.Unit.Units[1];

                if (buildingDimensionUnit != null)
                {
                    // The description reads as name (thickness x height), for example "Beam (24 x
                    // 30)".
                    return String.Format ("{0} ({1} x {2})", base.ItemDescription, buildingDimensionUnit.FormatValue (Thickness, false), buildingDimensionUnit.FormatValue (Height, false));
                }
                else
                {
                    return base.ItemDescription;
                }
            }
        }

        /// <summary>
        /// Will be called from the PageDialog if a change happened. Use the PageDialogEventArgs to determine which parameter was changed and how to respond.
        /// </summary>
        /// <param name="eventArgs">Specifies the event args of the dialog data controller</param>
        protected override void OnAppliedData (AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData (eventArgs);
            BaseWallProperties properties = Props;

            if (properties == null)
            {
                return;
            }

            // A null event or missing inner args means a full apply, so geometry, solid and
            // visualization are all rebuilt.
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                UpdateGeometry ();
                ConstructSolidGeometry ();

                // An under beam hangs below the ceiling, so its base is placed at the unfinished
                // ceiling level minus its own height.
                if (properties.WallType == WallType.UnderBeam)
                {
                    // Update position to new height.
                    BStory story = AECManager.GetStoryFromFoil (Document, Foil);
                    Vector3 translation = transformation.ExtractTranslate ();
                    Vector2 pos = new Vector2 (translation);
                    double curZ = translation.z;
                    // For example, a ceiling at 2.50 and a height of 0.30 gives a base at 2.20; if
                    // the base is at 2.10, it moves up by 0.10.
                    double newZ = story.LevelAtPos (pos, StoryLevelType.UnfinishedCeiling, false) - properties.Height;

                    // The move is skipped for tiny differences, so rounding noise does not trigger
                    // repeated moves.
                    if (!Util.NearEqual (newZ, curZ))
                    {
                        Move (new Vector3 (0.0, 0.0, (newZ - curZ)), false);
                    }
                }

                // The visualization object is recreated last, after the move, so it reflects the
                // final position and geometry.
                visualizationObject = CreateVisualizationObject ();

                return;
            }

            switch (eventArgs.EventArgs.Reason)
            {
                case DialogChangeReason.Initialization:
            UpdateGeometry ();
                break;
                case DialogChangeReason.Defaults:
                    {
                        // Defaults only reset the display materials; geometry is left as it is.
                        ResetVisualizationMaterials ();
                        break;
                    }
                case DialogChangeReason.DataChanged:
                    {
                        break;
                    }
                default:
                    {
                        break;
                    }
            }
        }
        #region public OVERRIDES

        /// <summary>
        /// Clones the given object and returns the clone.
        /// </summary>
        /// <returns>A copy of this instance</returns>
        public override Object Clone ()
        {
            BaseBearer clone = new BaseBearer (this);

            // A plain clone gets a new identity so it can coexist with the original in the
            // document.
            clone.objectGuid = Guid.NewGuid ();

            return (clone);
        }

        /// <summary>
        /// Clones the given object with its properties and returns the clone.
        /// </summary>
        /// <returns>A copy of this instance</returns>
        public override Object CloneUndo ()
        {
            // The undo clone keeps the same identity, so restoring it replaces the original
            // object.
            BaseBearer clone = new BaseBearer (this);
            return (clone);
        }

        /// <summary>
        /// Gets a localized name that describes the type of object represented by an instance of the derived class with the specified case attribute.
        /// </summary>
        /// <param name="nameCase">Determines whether the object index and lowercase definite article should be put before the name.</param>
        /// <returns>A name that describes the type of object and the passed parameters.</returns>
        public override string GetTypeName (TypeNameCase nameCase)
        {
            if (nameCase == TypeNameCase.Normal)
            {
                // Any wall type other than UnderBeam is named as an upstand beam.
                if (Props.WallType == WallType.UnderBeam)
                {
                    return ResourceHelper.GetString ("strBearerUnderBeam");
                }
                else
                {
                    return ResourceHelper.GetString ("strBearerUpstandBeam");
                }
            }

            return base.GetTypeName (nameCase);
        }

        /// <summary>
        /// Prepares the  page dialogs for this object.
        /// </summary>
        /// <param name="args">CyDialogPageArgs object holding arguments for construction of a dialog page.</param>
        /// <returns>A list with DialogPages.</returns>
        public override IList PreparePageDialog (CyDialogPageArgs args)
        {
            if (args == null)
            {
                return (null);
            }

            if (Props.WallType == WallType.UnderBeam)
            {
                args.PageDialog.Text = ResourceHelper.GetString ("strBearerUnderBeam");
            }
            else
            {
                args.PageDialog.Text = ResourceHelper.GetString ("strBearerUpstandBeam");
            }

            IList dialogPages = AddDialogPages (args);
            // Data changes are only passed on when applied, which is why OnAppliedData handles the
            // rebuild.
            args.PageDialog.DataEventHandling = PageEventHandlingType.ViaApply;
            args.PageDialog.DefaultsEventHandling = PageEventHandlingType.TewakeGeometry;
            args.PageDialog.PreviewEventHandling = PageEventHandlingType.PassThroughOnly;

            return (dialogPages);
        }
        /// <summary>
        /// Checks if the wall is handled by the AECManager intersection.
        /// </summary>
        /// <returns>True if this object is handled from AECManager.</returns>
        public override bool IsHandledByAECManagerIntersection ()
        {
            // Bearers always take part in the intersection handling of the AEC manager.
            return (true);
        }

        /// <summary>
        /// Will be called when a new story above or below was inserted, means a certain height above or below the first floor.
        /// </summary>
        /// <param name="story">The story that was added.</param>
        /// <param name="offset">The offset between the old and the new story.</param>
        public override void OnNewStoryInserted (BStory story, double offset)
        {
            base.OnNewStoryInserted (story, offset);
        }

        /// <summary>
        /// Will be called when the foil level has changed because of changes of the unfinished floor level or finished floor construction height above unfinished level parameter.
        /// </summary>
        /// <param name="story">The story with the changed foil level.</param>
        /// <param name="offset">The offset between the old and the new foil level.</param>
        public override void OnFoilLevelChanged (BStory story, double offset)
        {
            base.OnFoilLevelChanged (story, offset);
        }

        /// <summary>
        /// Will be called when the height of a story has been changed by the user.
        /// </summary>
        /// <param name="story">The story that has been changed.</param>
        /// <param name="offset">The offset between the old and the new story.</param>
        public override void OnStoryLevelChanged (BStory story, double offset)
        {
            base.OnStoryLevelChanged (story, offset);
        }

        /// <summary>
        /// Will be called when the story height (the distance to the next upper story) has changed.
        /// </summary>
        /// <param name="story">The story whose height changed.</param>
        /// <param name="offset">The height offset between the old and the new story height.</param>
        public override void OnStoryHeightChanged (BStory story, double offset)
        {
            base.OnStoryHeightChanged (story, offset);

            // An under beam hangs from the ceiling, so a change in story height moves it by the
            // same offset; an upstand beam stands on the floor and stays.
            if (Props.WallType == WallType.UnderBeam)
            {
                Vector3 moveDelta = new Vector3 (0.0, 0.0, offset);
                Move (moveDelta, false);
            }
        }
        #endregion
        #region PRIVATE METHODS
        /// <summary>
        /// actualizes the visual element
        /// </summary>
        private void ResetVisualizationMaterials ()
        {
            if (visualizationObject == null)
            {
                return;
            }

            ResetNodeMaterials (visualizationObject);
        }

        /// <summary>
        /// resets the visual elements material records to the walls default material
        /// </summary>
        /// <param name="node">Visual element</param>
        private void ResetNodeMaterials (ISceneNode node)
        {
            if (node == null)
            {
                return;
            }

            // Index 0 is skipped, and the texture transform list is read at index minus one,
            // because material index 1 pairs with the first texture transform.
            if (node.SolidMaterialIndex > 0 && node.SolidMaterialIndex < visualizationMaterials.Count)
            {
                node.Material.CopyFrom (visualizationMaterials[node.SolidMaterialIndex], false);
                node.TextureTransform.CopyValuesFrom (Props.TextureTransformList[node.SolidMaterialIndex - 1]);
            }

            // Child nodes are handled recursively, so the whole scene tree gets the default
            // materials.
            for (int i = 0; i < node.ChildCount; i++)
            {
                ResetNodeMaterials (node.GetChild (i));
            }
        }
        #endregion
    }
}
