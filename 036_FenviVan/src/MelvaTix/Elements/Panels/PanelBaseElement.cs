/*
 * Builds and maintains a panel element whose solid is a cross-section profile swept along a
 * straight axis inside an NC tree, and whose openings are cut as CNC pockets. GetProfil picks the
 * profile from the panel's cross-section type or height. UpdateSolidGeometry pushes that profile
 * into the first solid. ConstructSolidGeometry then regenerates the solids from the tree.
 * BuildCncPockets adds subtracting nodes where a wall's openings cross the panel, and the change
 * notifications from a wall trigger it. GetVisualizationObject caches a scene group that can also
 * hold red and blue markers on the top and bottom faces, built by GetRectPoly and AddPolyToScene.
 */
using System;
using System.Runtime.Serialization;
using System.Collections.Generic;

using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.GlobalSettings;

namespace FenviVan.MelvaTix.Elements.Panels {
    [Serializable]
    public class PanelBaseElement : AECNcNodeElement {
        /// <summary>
        /// Marker geometry nodes for the top and bottom faces; they are kept between visualization
        /// rebuilds and cleared instead of recreated.
        /// </summary>
        private IGeometryNode panelQualityTop;
        private IGeometryNode panelQualityBottom;
        #region Construction
        /// <summary>
        /// Creates the element without building an NC node; Bough is only tagged with its type code
        /// here.
        /// </summary>
        public PanelBaseElement(Document doc, PanelBaseElementProperties properties)
            : base(doc, properties, true) {
            Bough.Typ = 1 * 10000 + 400 + 1;
        }

        /// <summary>
        /// Creates the beam node for the panel: the axis starts at the matrix origin and runs
        /// axisLen along the matrix X direction, with the first polygon of GetProfil as its
        /// cross-section.
        /// </summary>
        public PanelBaseElement(Document doc, Matrix34 globalMatrix, double axisLen, PanelBaseElementProperties properties)
            : base(doc, properties, true) {
            // A length below 0.0001 counts as unset and is replaced by the properties' Length, so
            // the beam never gets a zero-length axis.
            if (axisLen < 0.0001) {
                axisLen = properties.Length;
            }
            Vector3List axis = new Vector3List();
            axis.Add(globalMatrix.MultPointX(0));
            axis.Add(globalMatrix.MultPointX(axisLen));
            NcTree nctree = new NcTree();
            // GetProfil reads PanelProperties, which the base constructor has already attached, so
            // it can run before Bough exists.
            Poly2List profil = GetProfil();
            Bough = nctree.Root.CreateBeamNode(true, properties.Name, globalMatrix, axisLen, axis, profil[0]);
            Bough.Typ = 1 * 10000 + 400 + 1;
        }

        public PanelBaseElement(PanelBaseElement src)
            : base(src) {
        }
        #endregion

        #region VaB
        /// <summary>
        /// Clone gives the copy a fresh objectGuid so it is a separate object in the document.
        /// </summary>
        public override object Clone() { // shallow copy                                            
            object obj = new PanelBaseElement(this);
            ((PanelBaseElement)obj).objectGuid = Guid.NewGuid();
            return obj;
        }

        /// <summary>
        /// Unlike Clone, this does not replace objectGuid, so the undo copy keeps the source's
        /// identity.
        /// </summary>
        public override object CloneUndo() {
            object obj = new PanelBaseElement(this);
            return obj;
        }

        /// <summary>
        /// The panel adds no state of its own to the serialized data; both serialization members
        /// only defer to the base class.
        /// </summary>
        public PanelBaseElement(SerializationInfo info, StreamingContext context)
            : base(info, context) {
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context) {
            base.GetObjectData(info, context);
        }

        #endregion

        #region Events
        /// <summary>
        /// Reacts to notifications in two independent passes: the first detaches the panel from a
        /// non-tree parent that changed or is being destroyed, and the second rebuilds CNC pockets
        /// when a wall moves.
        /// </summary>
        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs) {
            base.OnBaseObjectNotification(eventArgs);
            BaseObjectEventDescription desc = eventArgs.Description;
            switch (desc) {
                case BaseObjectEventDescription.BoeReferencedObjectModified:
                // The detach path runs only when the sender is this panel's own parent, the panel
                // is a tree element, the parent is not, and the parent's Children really contain
                // the panel.
                case BaseObjectEventDescription.BoeDetachingReferenceWithDestry: {
                    // von Parent aus abdrehen...
                    // Parent-Forms beachten...
                    if (this.Parent == eventArgs.Sender) // PB kann auch ein Kind sein
                        if (this.IsTreeElement) // hat er ein Parent?
                            if (this.Parent.IsTreeElement == false)
                            {
                                AECElement aecParent = this.Parent as AECElement;
                                if (aecParent != null)
                                    if (aecParent.Children.Contains(this)) {
                                        BaseObject p = this.Parent as BaseObject;
                                        if (p != null) {
                                            // The parent drops its reference first; the panel is
                                            // then removed from the document only if it has a
                                            // Foil.
                                            p.DetachReferenceTo(this);
                                            if (this.Foil != null)
                                                this.Document.Remove(this);
                                        }
                                    }
                            }
                    break;
                }
                default: {
                        break;
                }
            }

            // nach Openingänderung oder -erzeugung am Wänden werden die erzeugten Öffungen
            // der Wand an Panele weitergeleitet
            switch (desc) {
                // A transformation change sent by a wall means its openings may have moved, so the
                // panel recomputes its pockets from that wall.
                case BaseObjectEventDescription.BoeTransformationChanged: {
                    if (eventArgs.Sender is BaseWall) {
                        // The panel is taken out of the view manager while pockets and solids are
                        // rebuilt and inserted again afterwards, so the view is registered with
                        // the regenerated geometry.
                        Document.ViewManRemove(this);
                        BuildCncPockets(eventArgs.Sender as AECElement);
                        Document.ViewManInsert(this);
                    }
                    break;
                }
                default: {
                        break;
                }
            }
        }

        protected override void OnDocumentBaseObjectModified(Document sender, BaseObjectEventArgs eventArgs) {
            base.OnDocumentBaseObjectModified(sender, eventArgs);
        }

        public override void UpdateModified(BaseObjectEventArgs eventArgs) {
            base.UpdateModified(eventArgs);
        }
        #endregion

        #region computations
        /// <summary>
        /// Returns a list holding at most one profile polygon, centred vertically on the axis. An
        /// empty CrossSectionType selects by height; a known BBS name selects a grooved, rabbeted
        /// or flat builder. Callers read only the first entry.
        /// </summary>
        internal Poly2List GetProfil() {
            Poly2List pl = new Poly2List();
            PanelBaseElementProperties p = this.PanelProperties;
            double gnu_bs_h = 0.056;
            double gnu_bs_w = 0.028;

            // With no cross-section type, the height decides: within 0.01 of 0.097 (for example
            // 0.1, since |0.1−0.097| = 0.003) the panel gets a single side groove 0.056 deep and
            // 0.028 high; 0.12 falls through to the plain rectangle.
            if (p.CrossSectionType.Length < 1 || p.CrossSectionType == "") {//eigene Querschnitte
                if (Math.Abs(p.Height - 0.097) < 0.01) {//"Polymerbeton"
                    Poly2 exPoly2 = GetProfilExtrudedBBS(gnu_bs_h, gnu_bs_w);
                    if (exPoly2 != null)
                        pl.Add(exPoly2);
                }
                else {//"Stahl beton fertigteilplatte"
                    Poly2 rect = GetProfilRect();
                    if (rect != null)
                        pl.Add(rect);
                }
            }
            else {//BBS-Querschnitte
                double bs_28_h = 0.020;
                double bs_56_h = 0.028;
                double bs_amf_h = 0.033;
                double bs_w = 0.056;

                // Each case calls one builder; a builder that threw returns null, and that null
                // sets notFoundProfile.
                Poly2 newPoly = null;
                bool notFoundProfile = false;
                switch (p.CrossSectionType) {
                    case "BBS-FLAT":
                        newPoly = GetProfilRect();
                        if (newPoly != null)
                            pl.Add(newPoly);
                        else
                            notFoundProfile = true;
                        break;
                    case "BBS-GROOVE_28":
                        newPoly = GetProfilExtrudedBBS(bs_56_h, bs_56_h);
                        if (newPoly != null)
                            pl.Add(newPoly);
                        else
                            notFoundProfile = true;
                        break;
                    case "BBS-GROOVE_56":
                        newPoly = GetProfilExtrudedBBS(bs_w, bs_56_h);
                        if (newPoly != null)
                            pl.Add(newPoly);
                        else
                            notFoundProfile = true;
                        break;
                    case "BBS-DOUBLEGROOVE":
                        newPoly = GetProfilDoubleBBS(bs_56_h, bs_56_h);
                        if (newPoly != null)
                            pl.Add(newPoly);
                        else
                            notFoundProfile = true;
                        break;
                    case "BBS-TRIPLEGROOVE":
                        newPoly = GetProfilTripleBBS(bs_56_h, bs_56_h);
                        if (newPoly != null)
                            pl.Add(newPoly);
                        else
                            notFoundProfile = true;
                        break;
                    case "BBS-RABBET_20":
                        newPoly = GetProfilUniqueBBS(bs_w, bs_28_h);
                        if (newPoly != null)
                            pl.Add(newPoly);
                        else
                            notFoundProfile = true;
                        break;
                    case "BBS-RABBET_28":
                        newPoly = GetProfilUniqueBBS(bs_w, bs_56_h);
                        if (newPoly != null)
                            pl.Add(newPoly);
                        else
                            notFoundProfile = true;
                        break;
                    case "BBS-RABBET_33":
                        newPoly = GetProfilUniqueBBS(bs_w, bs_amf_h);
                        if (newPoly != null)
                            pl.Add(newPoly);
                        else
                            notFoundProfile = true;
                        break;
                    case "BBS-RABBET_AND_GROOVE":
                        newPoly = GetProfilGrooveAkuBBS(bs_w, bs_56_h);
                        if (newPoly != null)
                            pl.Add(newPoly);
                        else
                            notFoundProfile = true;
                        break;
                    // Any name not listed here is also treated as not found.
                    default:
                        notFoundProfile = true;
                        break;
                }
                // Unknown names and failed builders both fall back to the rectangle, so a BBS type
                // still yields a profile unless the rectangle itself fails.
                if (notFoundProfile) {
                    newPoly = GetProfilRect();
                    if (newPoly != null)
                        pl.Add(newPoly);
                }
            }
            return pl;
        }

        /// <summary>
        /// Rectangle of the panel's Width and Height. Example: Width 0.2, Height 0.1 gives corners
        /// at y 0 and −0.1, and the shift below moves them to ±0.05.
        /// </summary>
        private Poly2 GetProfilRect() {
            try {
                PanelBaseElementProperties p = this.PanelProperties;
                double width2 = p.Width / 2;
                double height = p.Height;
                Poly2 poly = new Poly2();
                poly.AddPoint(new Vector2(-width2, 0));
                poly.AddPoint(new Vector2(width2, 0));
                poly.AddPoint(new Vector2(width2, -height));
                poly.AddPoint(new Vector2(-width2, -height));
                // Every builder draws downward from y = 0 and then shifts up by half the height,
                // so all profiles are centred on the beam axis.
                poly.Translate(0, 0.5 * height);
                return poly;
            }
            catch {
                return null;
            }
        }
        /// <summary>
        /// Rectangle with one rectangular groove cut into each side at mid-height, groove_w deep
        /// and groove_h high. Example: Height 0.1, groove_h 0.028 puts the groove between y −0.036
        /// and −0.064, which becomes ±0.014 after the shift.
        /// </summary>
        private Poly2 GetProfilExtrudedBBS(double groove_w, double groove_h) {
            try {
                PanelBaseElementProperties p = this.PanelProperties;
                double width2 = p.Width / 2;
                double height = p.Height;
                Poly2 poly = new Poly2();
                poly.AddPoint(new Vector2(-width2, 0));
                poly.AddPoint(new Vector2(width2, 0));
                poly.AddPoint(new Vector2(width2, -height / 2 + groove_h / 2));
                poly.AddPoint(new Vector2(width2 - groove_w, -height / 2 + groove_h / 2));
                poly.AddPoint(new Vector2(width2 - groove_w, -height / 2 - groove_h / 2));
                poly.AddPoint(new Vector2(width2, -height / 2 - groove_h / 2));
                poly.AddPoint(new Vector2(width2, -height));
                poly.AddPoint(new Vector2(-width2, -height));
                poly.AddPoint(new Vector2(-width2, -height / 2 - groove_h / 2));
                poly.AddPoint(new Vector2(-width2 + groove_w, -height / 2 - groove_h / 2));
                poly.AddPoint(new Vector2(-width2 + groove_w, -height / 2 + groove_h / 2));
                poly.AddPoint(new Vector2(-width2, -height / 2 + groove_h / 2));
                poly.Translate(0, 0.5 * height);
                return poly;
            }
            catch {
                return null;
            }
        }
        /// <summary>
        /// Two grooves per side, the height split into three equal lands and two grooves, walked
        /// down the right side and back up the left.
        /// </summary>
        private Poly2 GetProfilDoubleBBS(double groove_w, double groove_h) {
            try {
                PanelBaseElementProperties p = this.PanelProperties;
                double width2 = p.Width / 2;
                double height = p.Height;
                Poly2 poly = new Poly2();

                // Example: Height 0.2, groove_h 0.028 gives lands of (0.2 − 0.056) / 3 = 0.048,
                // and 0.048 + 0.028 + 0.048 + 0.028 + 0.048 = 0.2 closes the outline exactly at
                // the bottom.
                double lower_higher_h = (height - (groove_h + groove_h)) / 3;

                double h = lower_higher_h;
                double h2 = lower_higher_h;
                double h3 = lower_higher_h;
                poly.AddPoint(new Vector2(-width2, 0));
                poly.AddPoint(new Vector2(width2, 0));
                poly.AddPoint(new Vector2(width2, -h));
                poly.AddPoint(new Vector2(width2 - groove_w, -h));
                poly.AddPoint(new Vector2(width2 - groove_w, -h - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h - h2));
                poly.AddPoint(new Vector2(width2 - groove_w, -h - groove_h - h2));
                poly.AddPoint(new Vector2(width2 - groove_w, -h - groove_h - h2 - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h - h2 - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h - h2 - groove_h - h3));
                poly.AddPoint(new Vector2(-width2, -h - groove_h - h2 - groove_h - h3));
                poly.AddPoint(new Vector2(-width2, -h - groove_h - h2 - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h - groove_h - h2 - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h - groove_h - h2));
                poly.AddPoint(new Vector2(-width2, -h - groove_h - h2));
                poly.AddPoint(new Vector2(-width2, -h - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h));
                poly.AddPoint(new Vector2(-width2, -h));
                poly.Translate(0, 0.5 * height);
                return poly;
            }
            catch {
                return null;
            }
        }

        /// <summary>
        /// Three grooves per side with four equal lands, built the same way as the double groove.
        /// </summary>
        private Poly2 GetProfilTripleBBS(double groove_w, double groove_h) {
            try {
                PanelBaseElementProperties p = this.PanelProperties;
                double width2 = p.Width / 2;
                double height = p.Height;
                Poly2 poly = new Poly2();

                // Example: Height 0.2, groove_h 0.028 gives lands of (0.2 − 0.084) / 4 = 0.029;
                // four lands plus three grooves add up to 0.2.
                double lower_higher_h = (height - (groove_h + groove_h + groove_h)) / 4;

                double h = lower_higher_h;
                double h2 = lower_higher_h;
                double h3 = lower_higher_h;
                double h4 = lower_higher_h;
                poly.AddPoint(new Vector2(-width2, 0));
                poly.AddPoint(new Vector2(width2, 0));
                poly.AddPoint(new Vector2(width2, -h));
                poly.AddPoint(new Vector2(width2 - groove_w, -h));
                poly.AddPoint(new Vector2(width2 - groove_w, -h - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h - h2));
                poly.AddPoint(new Vector2(width2 - groove_w, -h - groove_h - h2));
                poly.AddPoint(new Vector2(width2 - groove_w, -h - groove_h - h2 - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h - h2 - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h - h2 - groove_h - h3));
                poly.AddPoint(new Vector2(width2 - groove_w, -h - groove_h - h2 - groove_h - h3));
                poly.AddPoint(new Vector2(width2 - groove_w, -h - groove_h - h2 - groove_h - h3 - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h - h2 - groove_h - h3 - groove_h));
                poly.AddPoint(new Vector2(width2, -h - groove_h - h2 - groove_h - h3 - groove_h - h4));
                poly.AddPoint(new Vector2(-width2, -h - groove_h - h2 - groove_h - h3 - groove_h - h4));
                poly.AddPoint(new Vector2(-width2, -h - groove_h - h2 - groove_h - h3 - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h - groove_h - h2 - groove_h - h3 - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h - groove_h - h2 - groove_h - h3));
                poly.AddPoint(new Vector2(-width2, -h - groove_h - h2 - groove_h - h3));
                poly.AddPoint(new Vector2(-width2, -h - groove_h - h2 - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h - groove_h - h2 - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h - groove_h - h2));
                poly.AddPoint(new Vector2(-width2, -h - groove_h - h2));
                poly.AddPoint(new Vector2(-width2, -h - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h - groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -h));
                poly.AddPoint(new Vector2(-width2, -h));
                poly.Translate(0, 0.5 * height);
                return poly;
            }
            catch {
                return null;
            }
        }

        /// <summary>
        /// Rabbet profile: the top band, groove_h high, is narrowed by groove_w on both sides, and
        /// the rest down to the bottom has the full width.
        /// </summary>
        private Poly2 GetProfilUniqueBBS(double groove_w, double groove_h) {
            try {
                PanelBaseElementProperties p = this.PanelProperties;
                double width2 = p.Width / 2;
                double height = p.Height;
                Poly2 poly = new Poly2();
                poly.AddPoint(new Vector2(-width2 + groove_w, 0));
                poly.AddPoint(new Vector2(width2 - groove_w, 0));
                poly.AddPoint(new Vector2(width2 - groove_w, -groove_h));
                poly.AddPoint(new Vector2(width2, -groove_h));
                poly.AddPoint(new Vector2(width2, -height));
                poly.AddPoint(new Vector2(-width2, -height));
                poly.AddPoint(new Vector2(-width2, -groove_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -groove_h));
                poly.Translate(0, 0.5 * height);
                return poly;
            }
            catch {
                return null;
            }
        }

        /// <summary>
        /// Alternates narrowed and full-width bands from top to bottom: rabbet, full, narrowed,
        /// full, with the narrowing groove_w on both sides.
        /// </summary>
        private Poly2 GetProfilGrooveAkuBBS(double groove_w, double rabbet_h) {
            try {
                PanelBaseElementProperties p = this.PanelProperties;
                double width2 = p.Width / 2;
                double height = p.Height;
                Poly2 poly = new Poly2();

                // The two full-width bands share the height left after two rabbets. Example:
                // Height 0.2, rabbet_h 0.028 gives (0.2 − 0.056) / 2 = 0.072 each, and 0.028 +
                // 0.072 + 0.028 + 0.072 = 0.2.
                double groove_h = groove_h = (height - (rabbet_h + rabbet_h)) / 2;

                poly.AddPoint(new Vector2(-width2 + groove_w, 0));
                poly.AddPoint(new Vector2(width2 - groove_w, 0));
                poly.AddPoint(new Vector2(width2 - groove_w, -rabbet_h));
                poly.AddPoint(new Vector2(width2, -rabbet_h));
                poly.AddPoint(new Vector2(width2, -rabbet_h - groove_h));
                poly.AddPoint(new Vector2(width2 - groove_w, -rabbet_h - groove_h));
                poly.AddPoint(new Vector2(width2 - groove_w, -rabbet_h - groove_h - rabbet_h));
                poly.AddPoint(new Vector2(width2, -rabbet_h - groove_h - rabbet_h));
                poly.AddPoint(new Vector2(width2, -rabbet_h - groove_h - rabbet_h - groove_h));
                poly.AddPoint(new Vector2(-width2, -rabbet_h - groove_h - rabbet_h - groove_h));
                poly.AddPoint(new Vector2(-width2, -rabbet_h - groove_h - rabbet_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -rabbet_h - groove_h - rabbet_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -rabbet_h - groove_h));
                poly.AddPoint(new Vector2(-width2, -rabbet_h - groove_h));
                poly.AddPoint(new Vector2(-width2, -rabbet_h));
                poly.AddPoint(new Vector2(-width2 + groove_w, -rabbet_h));
                poly.Translate(0, 0.5 * height);
                return poly;
            }
            catch {
                return null;
            }
        }
        /// <summary>
        /// Rewrites the cross-section of the existing swept solid in place from the current
        /// properties, so width, height or type changes reach the tree before solids are
        /// regenerated.
        /// </summary>
        internal void UpdateSolidGeometry() {
            try {
                // Only the first solid of Bough is updated, and only when it is a
                // poly-along-spline solid; otherwise nothing changes.
                SolidPolyAlongSpline solidPoly = this.Bough.Solids[0] as SolidPolyAlongSpline;
                if (solidPoly != null) {
                    Poly2List pl = GetProfil();
                    solidPoly.SetCrossPolyKoords(pl[0]);
                }
            }
            catch (Exception e) {
                Logging.Log(this, e.StackTrace, LoggingType.logOnlyFile);
            }
        }

        /// <summary>
        /// Rebuilds the solids list from scratch: it drops the cached scene node, clears the
        /// solids, refreshes the profile and node parameters, and lets the tree create the solids.
        /// Failures are only logged to file, which can leave the list partly filled.
        /// </summary>
        public override void ConstructSolidGeometry() {
            try {
                // The visualization is derived from the solids, so the cached node is discarded
                // first and GetVisualizationObject will rebuild it.
                if (visualizationObject != null)
                    DisposeVisualizationObject(false);
                base.ClearSolidGeometry();

                AECProperties p = this.GetAECProperties;
                if (p == null)
                    return;
                // Material index −1 stands for no material when the properties list none.
                int matInd = -1;
                if (p.Materials.Count > 0)
                    matInd = p.Materials[0].VisuMaterialIndex;

                // When external result solids are set, they replace the tree entirely and the NC
                // tree is neither updated nor evaluated.
                if (mExternResultObjs != null) {
                    foreach (SolidObj o in mExternResultObjs) {
                        Solid h = o.mCySolid;
                        solids.Add(h);
                    }
                    return;
                }

                // Bough must sit in a tree for CreateSolids; a detached node is inserted into a
                // new tree and Bough is replaced by the inserted node.
                NcTree nct = Bough.GetParentTree() as NcTree;
                if (nct == null) {
                    nct = new NcTree();
                    Bough = nct.Root.InsertBough(this.Bough);
                }
                UpdateSolidGeometry();
                NcBaseObj bough = this.Bough;

                bough.MaterialID = matInd;
                // WY and HZ carry the cross-section width and height from the properties onto the
                // node.
                bough.Parameter.Set(new NcPara("WY", this.CrossSectionWidth));
                bough.Parameter.Set(new NcPara("HZ", this.CrossSectionHeight));

                // Evaluates the whole tree, including any subtracting pocket nodes under Bough.
                SolidObjCollection haupt_solids = nct.CreateSolids(null);
                if (haupt_solids != null) {
                    foreach (SolidObj o in haupt_solids) {
                        Solid haupt_solid = o.mCySolid;
                        // Each solid's texture matrix is the inverse of its placement matrix,
                        // tying texture coordinates to the solid's local frame.
                        haupt_solid.TextureMatrixInverted = Matrix34.Invert(o.mMatrix);
                        solids.Add(haupt_solid);
                    }
                }
            }
            catch (Exception e) {
                Logging.Log(this, e.StackTrace, LoggingType.logOnlyFile);
            }
        }

        /// <summary>
        /// Replaces this panel's pocket nodes with new ones for each opening of the given wall that
        /// overlaps the panel's solids. Returns true when at least one opening overlapped, false
        /// when CNC was manually removed or an error was logged.
        /// </summary>
        internal bool BuildCncPockets(AECElement boundingWall) {
            try {
                // A panel flagged with manual CNC removal keeps whatever pocket nodes it already
                // has.
                if (PanelProperties.IsManuel(ComponentManuelFlags.removed_CNC) == true)
                    return false;
                NcNode nc_bough = Bough;
                // Nodes of type 9501 are the pockets this method creates; removing them and
                // rebuilding first ensures the overlap test below runs on the panel without old
                // cuts.
                NcBaseObjCollection ncc = nc_bough.FindNodes(9501);
                if (ncc.Count > 0) {
                    foreach (NcNode node in ncc)
                    {
                        nc_bough.Clients.Remove(node);
                    }
                    ConstructSolidGeometry();
                }

                bool added = false;
                // The Z reference page defines the panel's local frame; openings are brought into
                // it through the inverse matrix so the cut plane can be the local plane Z = 0.
                NcPage pref = new NcPage(nc_bough, eRefPageTyp.ePageZ);
                Matrix4 page_matrix = new Matrix4(pref.matrixInvers);
                Plane new_plane = new Plane(new Vector3(0, 0, 1), new Vector3(0, 0, 0));
                // Pockets extend ext beyond the page length at both ends. Example: sizeZ 0.1 gives
                // pkt_len 4.1, with the axis running from −2.0 to 2.1 in the pocket base's X.
                double ext = 2.0;
                double pkt_len = pref.sizeZ + 2.0 * ext;
                Matrix34 pkt_base = Matrix34.RotationY(0, 1) * Matrix34.RotationZ(0, 1) * pref.matrix;
                foreach (BaseOpening o in boundingWall.Openings) {
                    foreach (Solid i in this.Solids) {
                        // The intersection with a copy of the opening solid serves only as an
                        // overlap test; volumes up to 0.000001 are treated as touching, not
                        // overlapping.
                        Solid h = i.Intersectioned(o.OpeningSolid.Clone() as Solid);
                        

                        if (h.Volume() > 0.000001) {
                            Solid op_part = o.OpeningSolid.Clone() as Solid;
                            // The opening solid is copied before transforming, so the wall's own
                            // opening solid stays unchanged.
                            op_part.Transform(page_matrix);
                            Solid op_split1 = new Solid();
                            Solid op_split2 = new Solid();

                            // Splitting tags the new cut faces with material 9999, which lets the
                            // next line fetch exactly the section at Z = 0 from the second half.
                            op_part.Split(new_plane, op_split1, op_split2, 9999);
                            Poly3ExList pl = op_split2.GetFacesPolysMaterialSpecific(9999, true);
                            if (pl != null && pl.Count > 0) {
                                // Only the outer contour of the first cut face is used, read in
                                // the Y/Z axes and turned into the pocket's 2D cross-section.
                                Poly2 pkt_poly = new Poly2(pl[0].Contours[0], AxisType.AxisYZ);

                                // Degenerate sections with fewer than three points or an area up
                                // to 0.00001 create no node.
                                if (pkt_poly.Points.Count > 2 && Math.Abs(pkt_poly.Area) > 0.00001) {
                                    Vector3List axis = new Vector3List();
                                    axis.Add(pkt_base.MultPoint(new Vector3(-ext, 0, 0)));
                                    axis.Add(pkt_base.MultPoint(new Vector3(-ext + pkt_len, 0, 0)));

                                    NcNode pkt1 = nc_bough.CreateBeamNode(true, "CNC_POLY", pkt_base, pkt_len, axis, pkt_poly);
                                    // eMin makes the node subtract its swept solid from the panel
                                    // when the tree is evaluated.
                                    pkt1.BooleanOperation = eBooleanOperation.eMin;
                                    pkt1.Typ = 9501;
                                }
                            }
                            // The opening counts as added even when its section was too small for
                            // a node, and break stops after the first overlapping solid, so each
                            // opening creates at most one pocket.
                            added = true;
                            break;
                        }
                    }
                }
                // The tree has new subtracting nodes, so the solids are regenerated to show the
                // cuts.
                if (added)
                    ConstructSolidGeometry();
                return added;
            }
            catch (Exception ex) {
                Logging.Log(this, ex.StackTrace, LoggingType.logOnlyFile);
                return false;
            }
        }

        /// <summary>
        /// Collects, across all solids, the faces lying in the plane through the Z page origin with
        /// the page's reversed Z normal, or all faces of a solid that has none in that plane.
        /// Returns null when any solid yields no faces at all or on error.
        /// </summary>
        public List<Poly3Ex> GetTopPoly()
        {
            try {
                List<Poly3Ex> solidTopPlanes = new List<Poly3Ex>();
                NcPage pref = new NcPage(this.Bough, eRefPageTyp.ePageZ);
                Vector3 origin = pref.matrix.Origin;
                // The normal is the page's local +Z turned to global coordinates and negated; it
                // is left unnormalized.
                Plane currentTopPlane = new Plane(pref.matrix.MultNormalNotNormalize(new Vector3(0, 0, 1)) * -1, origin);

                foreach (Solid solidItem in this.solids) {
                    Poly3ExList giantPoly = solidItem.GetFacesPolysPlaneSpecific(currentTopPlane);
                    if (giantPoly == null || giantPoly.Count < 1) {
                        giantPoly = solidItem.FacesPolys();
                    }
                    // One solid without faces discards everything gathered so far and makes the
                    // whole result null.
                    if (giantPoly == null || giantPoly.Count < 1)
                        return null;


                    foreach (Poly3Ex p in giantPoly) {
                        solidTopPlanes.Add(p);
                    }
                }
                return solidTopPlanes;
            }
            catch (Exception ex) {
                Logging.Log(this, ex.StackTrace, LoggingType.logOnlyFile);
                return null;
            }
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strPanelProperties", AssignablePropertyType.None)]
        public PanelBaseElementProperties PanelProperties {
            // Looks the panel properties up among the element's properties; the as-cast gives null
            // if the stored object is of another type.
            get {
                return this.Properties.GetTypedObject(typeof(PanelBaseElementProperties)) as PanelBaseElementProperties;
            }
        }
        public override double CrossSectionHeight {
            get {
                return PanelProperties.Height;
            }
        }
        public override double CrossSectionWidth {
            get {
                return PanelProperties.Width;
            }
        }
        public override Transform3D TextureTransform {
            get {
                return PanelProperties.TextureTransform;
            }
        }
        public override eBeamDrawingType BeamDrawingType {
            get {
                return eBeamDrawingType.ePanelElement;
            }
        }

        #endregion

        /// <summary>
        /// Builds the scene group once and caches it; ConstructSolidGeometry disposes the cache so
        /// the next call rebuilds. The group holds the base visualization and, when the beta
        /// setting is on, a red top marker and a blue bottom marker.
        /// </summary>
        public override ISceneNode GetVisualizationObject() {
            if (visualizationObject == null) {
                IGroupNode node = SceneManager.CreateGroupNode();
                node.GUID = ObjectGuid;
                node.AddChild(base.GetVisualizationObject());

                // The settings are read only while the cache is empty, so toggling the beta flag
                // shows up only after the next rebuild.
                XmlSettings visualizationSettings = new XmlSettings(true);                

                if (visualizationSettings.beta_activatePanelQualitySymbols) {
                    Poly3 poly_top = this.GetRectPoly(true);
                    if (poly_top != null) {
                        if (panelQualityTop == null)
                            panelQualityTop = SceneManager.CreateGeometryNode();
                        else
                            panelQualityTop.ClearGeometry();

                        this.AddPolyToScene(node, panelQualityTop, poly_top, new Color4(1, 0, 0));
                        node.AddChild(panelQualityTop);
                    }

                    Poly3 poly_bottom = this.GetRectPoly(false);
                    if (poly_bottom != null) {
                        // The bottom polygon is reversed so its winding faces the other way from
                        // the top marker.
                        poly_bottom.Revert();
                        if (panelQualityBottom == null)
                            panelQualityBottom = SceneManager.CreateGeometryNode();
                        else
                            panelQualityBottom.ClearGeometry();

                        this.AddPolyToScene(node, panelQualityBottom, poly_bottom, new Color4(0, 0, 1));
                        node.AddChild(panelQualityBottom);
                    }
                }
                // LockDispose is set on the cached group, and Selectable lets it be picked with
                // the element's GUID.
                visualizationObject = node;
                node.Selectable = true;
                node.LockDispose = true;
            }
            return visualizationObject;

        }

        /// <summary>
        /// Returns a closed 0.2 × 0.2 square centred halfway along the panel, placed just outside
        /// its top or bottom face in global coordinates, or null on error.
        /// </summary>
        public Poly3 GetRectPoly(bool top) {
            try {
                NcPage pref = new NcPage(Bough, eRefPageTyp.ePage4Side);
                // The ray at half of sizeZ above or below the axis runs along the face; its length
                // gives the panel length and its z gives the face height.
                RayXYZ ray = pref.GetRay(0, 0.5 * pref.sizeZ);

                if (!top) {
                    ray = pref.GetRay(0, -(0.5 * pref.sizeZ));
                }

                Line3 l3 = new Line3(ray.Org, ray.End);
                // The ray line is brought into page-local coordinates so the square can be laid
                // out along local X and Y.
                l3.Transform(new Matrix4(pref.matrixInvers));
                Poly3 p = new Poly3();
                p.Points.Add(new Vector3(l3.Length * 0.5 + 0.1, 0.1, l3.p1.z));
                p.Points.Add(new Vector3(l3.Length * 0.5 - 0.1, 0.1, l3.p1.z));
                p.Points.Add(new Vector3(l3.Length * 0.5 - 0.1, -0.1, l3.p1.z));
                p.Points.Add(new Vector3(l3.Length * 0.5 + 0.1, -0.1, l3.p1.z));
                p.Closed = true;

                // The 0.001 offset moves the marker off the face outward so it is not drawn inside
                // the surface.
                if (top) {
                    p.Translate(0, 0, 0.001);
                } else {
                    p.Translate(0, 0, -0.001);
                }
                p.Transform(new Matrix4(pref.matrix));
                return p;
            }
            catch (Exception e) {
                Logging.Log(this, e.StackTrace, LoggingType.logOnlyFile);
                return null;
            }
        }

        /// <summary>
        /// Fills a geometry node with the tessellated polygon in a new material of the given colour
        /// and hangs it under parent. Returns null on error, a value the callers here do not read.
        /// </summary>
        private IGeometryNode AddPolyToScene(ISceneNode parent, IGeometryNode node, Poly3 p, Color4 color) {
            try {
                node.Parent = parent;
                node.Material = SceneManager.CreateBaseMaterial();
                node.Material.BaseColor = color;

                // Flächen Tesselieren
                Triangle3List triList = new Triangle3List();
                // A null tessellation result leaves the list empty, so the node gets no faces.
                Triangle3List tempTriList = Torvolio.CyVisu.Tesselator.Tesselate(p);
                if (tempTriList != null) {
                    triList.AddRange(tempTriList);
                }

                foreach (Triangle3 itemT in triList) //p1,p2,p3 = global
                {
                    // Texture coordinates are the global x and y of each vertex, and each triangle
                    // adds three vertices followed by one face.
                    node.AddVertex(itemT.p1, new Vector2(itemT.p1.x, itemT.p1.y));
                    node.AddVertex(itemT.p2, new Vector2(itemT.p2.x, itemT.p2.y));
                    node.AddVertex(itemT.p3, new Vector2(itemT.p3.x, itemT.p3.y));
                    node.AddFace();
                }
                return node;
            }
            catch (Exception e) {
                Logging.Log(this, e.StackTrace, LoggingType.logOnlyFile);
                return null;
            }
        }

    }
}
