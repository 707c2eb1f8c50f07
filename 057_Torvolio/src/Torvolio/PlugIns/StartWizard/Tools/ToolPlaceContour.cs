namespace Torvolio.PlugIns.StartWizard.Tools
{
    #region Using

    using Torvolio.CyCore;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.PrilaZo;
    using Torvolio.CyVisu;
    using Torvolio.CyVisu.Public;
    using ProjectWizard;

    #endregion

    /// <summary>
    /// The tool to define the position of a contour
    /// </summary>
    public class ToolPlaceContour : ToolOnePoint
    {
        #region Fields

        private readonly Poly2 contourPoly;

        private readonly NewPlanData planData;

        private NewRoofData roofData;

        private NewStoryData storyData;

        private SpecialCladdingData specialCladdingData;

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="ToolPlaceContour"/> class.
        /// </summary>
        /// <param name="doc"><see cref="Document"/> to create the new tool for</param>
        /// <param name="foil">the <see cref="BFoil"/> the tool is working for</param>
        /// <param name="undoText">undo text to set at the <see cref="Document"/></param>
        /// <param name="cursor"><see cref="Cursor"/> to use during the tool operation</param>
        /// <param name="exclusiveMode">type of exclusive operation</param>
        /// <param name="planData">The plan data.</param>
        /// <param name="storyData">The story data.</param>
        /// <param name="roofData">The roof data.</param>
        /// <param name="specialCladdingData">The special cladding data.</param>
        public ToolPlaceContour(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
                               NewPlanData planData, NewStoryData storyData, NewRoofData roofData, SpecialCladdingData specialCladdingData)
           : base(doc, foil, undoText, cursor, exclusiveMode)
        {
            this.planData = planData;
            this.roofData = roofData;
            this.storyData = storyData;
            this.specialCladdingData = specialCladdingData;

            // The outline is built once and then moved in place by TransferPoint.
            this.contourPoly = planData.BuildOutline(true);

            // The wall element only feeds the cursor preview and the toggle offsets; the real
            // walls are created by InsertPlan.
            ContourWallElement walls = new ContourWallElement(doc, this.contourPoly, planData);
            this.SetCursorContruction(walls);
            // Registers the align and foundation offsets that the user can toggle; the chosen one
            // arrives as ToggleOffset.
            walls.AddToggleOffsets(this.toggleOffsets, Modifications.Move);
        }

        private void SetCursorContruction(BConstructionalElement construction)
        {
            // With any cursor other than CursorStandard there is no 3D preview, but placement
            // still works.
            CursorStandard cs = this.cursor as CursorStandard;
            if (cs == null)
            {
                return;
            }
            cs.TypeOfCursor = CursorStandard.CursorType.Xyz;
            cs.Lines3DClear();

            ISceneNode constructionNode = construction.GetVisualizationObject();
            // The node of an element of one solid is that solid's own node, without children.
            ISceneNode tintedNode = constructionNode.ChildCount > 0 ? constructionNode.GetChild(0) : constructionNode;
            // Child 0 gets a fresh material so the green half-transparent tint does not change a
            // shared material.
            tintedNode.Material = SceneManager.CreateBaseMaterial();
            tintedNode.Material.BaseColor = new Color4(System.Drawing.Color.Green);
            tintedNode.Material.Transparency = 0.5;

            cs.Cursor3D = constructionNode;
            // Only the first solid's faces are drawn as preview lines.
            Poly3ExList lines = construction.Solids[0].FacesPolys();
            cs.Lines3DAddPolys(lines);
        }

        #region Overrides

        /// <summary>
        /// Transfers the selected point to the tool
        /// </summary>
        /// <param name="point">The selected point</param>
        /// <returns>
        /// The result<br/>
        /// Possible:<br/>
        /// Run:        Tool should go into next round with next point<br/>
        /// Repeat:     Request new point for this round<br/>
        /// Finish:     Tool finishes with successful result<br/>
        /// Error:      Tool finishes with error result<br/>
        /// </returns>
        /// <remarks>
        /// Every implementation of a tool type need to implement this method to
        /// to parce the new point(s) into the calling tool.<br/>
        /// The method defines what should happen with a (series) of selected
        /// point(s).
        /// </remarks>
        protected override Result TransferPoint(Vector3 point)
        {
            // transfer the point
            base.TransferPoint(point);

            // The toggle offset is added before translating, so the inserted plan matches the
            // previewed position.
            point += this.ToggleOffset;

            // Translate changes contourPoly itself; because the tool finishes after this one
            // point, the shift is applied only once.
            this.contourPoly.Translate(point.x, point.y);

            // set contour near position
            StartWizard.InsertPlan(point, this.contourPoly, this.planData, this.storyData,
                                   this.roofData, this.specialCladdingData);

            // tool finishes
            return Result.Finish;
        }

        #endregion


    }
}
