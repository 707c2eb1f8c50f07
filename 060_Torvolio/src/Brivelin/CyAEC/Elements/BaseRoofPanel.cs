using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.IO;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Serialization;
using Brivelin.CyCore;
using Brivelin.CyCore.Quantities;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Tools.MultiCopy;
using Brivelin.CyCore.V2D;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Hatchures;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath;
using NumUtil = Brivelin.CyMath.Util;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Collections;
using Brivelin.CySolid;
using Brivelin.CyVisu.Public;
using Brivelin.CyAEC.Model;
using Brivelin.CyAEC.Elements.Roof;
using Brivelin.CyAEC.Elements.RoofPanels;

namespace Brivelin.CyAEC.Elements
{
    /// <summary>
    /// Abstrakte Basisklasse aller Dachplatten-Elemente.
    /// </summary>
    [Serializable]
    public abstract class BaseRoofPanel : AECElement, IRoofElement, IAnchorPointsProvider, IAreaProvider, IVolumeProvider
    {
        #region private fields

        private const double defaultParentDepthOffset = 0.1; // depthOffset bei ParentChanged

        private readonly Vector3List anchorPoints = new Vector3List();

        #endregion

        #region protected fields

        protected BaseRoofPanelContour panelContour; // null -> Quad
        protected V2DObjectList panelSymbol; // null -> kein Panel-Hatch
        protected Vector3 refNormal; // Referenznormale für die Drehung des Flächen-Polys in der XY-Ebene
        protected double refNormalRotation; // Referenz-Rotation für die Drehung des Flächen-Polys in der Z-Ebene
        protected Solid openingSolid; // Durchbruch im Dach
        protected Poly3ExList openingPolys; // enthält die Polys von openingSolid (gecached)
        protected double parentDepthOffset; // Z-Offset von dem RoofPanel, abhängig von Cladding
        protected bool reconstructedSolidGeometry; // true = ReconstructSolidGeometry() wurde aufgerufen

        /// <summary>
        /// Entspricht bei Faltwänden die <b>Falzlinie</b>, zu der dieses Element gehört.
        /// Muss <b>optional</b> in abgeleiteten Klassen vom User gesetzt werden, default: null.
        /// </summary>
        protected RoofCrease parentRoofCrease;

        /// <summary>
        /// Flag zeigt an, ob ValidateRoofCrease() in SphereMove() und SphereCopy() aufgerufen wird oder nicht.
        /// </summary>
        protected bool autoValidateRoofCrease = true;

        #endregion

        #region Constructors

        protected BaseRoofPanel(Document doc, BaseRoofPanelContour pc, Transform3D tr, Vector3 n)
            : base(doc)
        {
            panelContour = pc != null ? (BaseRoofPanelContour)(pc.Clone()) : null;
            panelSymbol = null; // wird noch nicht verwendet
            refNormal = (Vector3)n.Clone();
            if (tr != null)
                transformation.CopyValuesFrom(tr);
        }

        protected BaseRoofPanel(BaseRoofPanel b)
            : base(b as AECElement)
        {
            if (b.panelContour != null)
                panelContour = (BaseRoofPanelContour)b.panelContour.Clone();
            else
                panelContour = null;

            if (b.panelSymbol != null)
                panelSymbol = (V2DObjectList)b.panelSymbol.Clone();
            else
                panelSymbol = null;

            refNormal = (Vector3)b.refNormal.Clone();
            refNormalRotation = b.refNormalRotation;

            if (b.openingSolid != null)
                openingSolid = (Solid)b.openingSolid.Clone();
            else
                openingSolid = null;

            if (b.openingPolys != null)
                openingPolys = b.openingPolys.Copy();
            else
                openingPolys = null;

            parentDepthOffset = b.parentDepthOffset;
            parentRoofCrease = b.parentRoofCrease;
        }

        protected BaseRoofPanel(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            refNormal = (Vector3)info.GetValue("RefNormal", typeof(Vector3));
            refNormalRotation = info.GetDouble("RefNormalRotation");
        }

        #endregion

        #region abstract properties

        public abstract double Width { get; set; }

        public abstract double Height { get; set; }

        public abstract double Depth { get; set; }

        public abstract BaseRoofPanelProperties RoofPanelProps { get; }

        public abstract RoofPanelRepresentationProperties RepresentationProps { get; }

        #endregion

        #region AECObject

        /// <summary>
        /// Includes width and height: "symbol (width x height)"
        /// </summary>
        public override string ItemDescription
        {
            get
            {
                Unit unit = Application.Settings.Unit.Units[1];
                if (unit != null)
                    return String.Format("{0} ({1} x {2})", base.ItemDescription, 
                        unit.FormatValue(Width, false), unit.FormatValue(Height, false));
                else
                    return base.ItemDescription;
            }
        }

        #endregion

        #region BaseObject

        public override bool IsMutableBy(Modifications modification)
        {
            // Copy & Move geht auch auf der Z-Ebene
            if (modification.AnyFlagsSet(Modifications.CintegralZPositionBelowZero |
                                         Modifications.SoleZPositionBelowZero |
                                         Modifications.CoveredByOtherObject))
                return false;
            return true;
        }

        public override void ModifyMutationOptions(Modifications modification, Object options)
        {
            base.ModifyMutationOptions(modification, options);

            ToolMultiCopyOptions toolMultiCopyOptions = options as ToolMultiCopyOptions;
            if (toolMultiCopyOptions != null)
            {
                int toolMultiCopyPermissionFlags = (int)toolMultiCopyOptions.Permissions;
                FlagSet.RemoveFlag(ref toolMultiCopyPermissionFlags, (int)MultiCopyPermissionFlags.RotationZ); // verhindert eine falsche Orientierung bei der Kopie
                FlagSet.RemoveFlag(ref toolMultiCopyPermissionFlags, (int)MultiCopyPermissionFlags.RotationXY); // verhindert eine falsche Orientierung bei der Kopie
                FlagSet.RemoveFlag(ref toolMultiCopyPermissionFlags, (int)MultiCopyPermissionFlags.Mirror); // verhindert eine falsche Orientierung bei der Kopie
                toolMultiCopyOptions.Permissions = (MultiCopyPermissionFlags)toolMultiCopyPermissionFlags;

                // Für eine korrekte Berechnung der Winkel beim Kopieren die aktuelle Z-Orientierung des Bauteils übergeben
                toolMultiCopyOptions.UserNormal = new Vector3(refNormal);
            }
        }

        public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
        {
            if (Parent != null && parentRoofCrease != null)
                return new RoofElementToolConstraint(tool, this);

            return base.GetMutationConstraint(tool, modification);
        }

        #endregion

        #region IBaseObject2D

        public override void Insert2DRep(ViewMan2D viewMan)
        {
            RoofPanelRepresentationProperties repProps = RepresentationProps;
            if (viewMan is ViewManTopView)
            {
                Poly3 topViewPoly = GetTopViewPoly();

                // Durchbruch-Füllung
                InsertOpeningFilling2DRep(viewMan, repProps, topViewPoly);

                // Draufsicht
                V2DPolygon polygon = new V2DPolygon(new Poly2(topViewPoly, NumUtil.AxisType.Z), HatchFillProperties.Empty, repProps.LineProps, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.ObjectTransformable | V2DObjectBehaviorFlags.NeedsNoTransform);
                polygon.Transform(transformation.Matrix);
                viewMan.InsertV2DObject(this, polygon);
            }
            else if (viewMan is ViewManSection)
            {
                ((ViewManSection)viewMan).InsertMeshObject(this, GetVisualizationObject(), repProps.LineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.ObjectTransformable);
            }
        }

        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            // nur für x/y-Ebene
            if (viewMan == null || viewMan is ViewManTopView)
            {
                if (refNormal.NearEqual(Vector3.unitZ) ||
                    refNormal.NearEqual(Vector3.negativeUnitZ))
                {
                    Poly2 ns = CreateContourPoly();
                    if (ns != null)
                    {
                        ns.Transform(transformation.Matrix);
                        return ns;
                    }
                }
            }

            return base.GetPoly2D(viewMan);
        }

        #endregion

        #region AECElement

        public override void OnPastedObject(CopyObjectsEventArgs eventArgs)
        {
            base.OnPastedObject(eventArgs);

            // Referenz zu neuem Parent wieder herstellen
            if (Parent == null)
            {
                BaseRoof parent = null;
                BEnvironment env = AECManager.GetEnvironment(objectDocument);
                if (env != null)
                    parent = env.GetObjectAtPos(ObjectSearchScope.Document, null, new ObjectTypeFilter(typeof(BaseRoof)), new Vector2(transformation.ExtractTranslate())) as BaseRoof;
                if (parent != null)
                    parent.AddChildElement(this, false);
            }
        }

        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);

            if (openingSolid != null)
                openingSolid.Translate(translation);
        }

        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);

            if (openingSolid != null)
                openingSolid.Rotate(center, axis, angle);

            // Refno-Lage beeinflussen
            if (axis.NearEqual(Vector3.unitZ))
            {
                refNormal.Rotate(Vector3.zeroVector, axis, angle);
                refNormal.Normalize();
            }
        }

        public override void OnReconstructReferences()
        {
            try
            {
                base.OnReconstructReferences();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                reconstructedSolidGeometry = false;
            }
        }

        public override void OnReconstructSolidGeometry()
        {
            try
            {
                base.OnReconstructSolidGeometry();

                ConstructSolidGeometry();

                // reconstructedSolidGeometry bei JEDEM Environment-Build ueberschreiben
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                reconstructedSolidGeometry = true;
            }
        }

        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();
            reconstructedSolidGeometry = false;
        }

        public override void ConstructSolidGeometry()
        {
            // Durchbruch zur Konstruktion wegwerfen
            if (openingSolid != null)
            {
                openingSolid.Dispose();
                openingSolid = null;
            }

            if (panelContour == null)
                return;

            // Kein Flächen-Dach: Grund-Solid erstellen (länglicher Sweep)
            openingSolid = CreateOpeningSolid();
            openingPolys = openingSolid.FacesPolys();

            // Snap-Punkte am Top- und Bottom-Polygon setzen (gesetzt werden dürfen sie nur im SG erzeugten Zustand)
            SetAnchorPoints();

            // alle Solids des OpeningSolid um die Normal-Axen drehen
            RotateSolid(openingSolid);
        }

        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);

            if (updatingObject)
                return;

            // Parent
            if (Parent == eventArgs.Sender)
            {
                switch (eventArgs.Description)
                {
                    case BaseObjectEventDescription.Modified:
                        if(!eventArgs.Reactive)
                        {
                            // reaktiv an Dach gekoppelt
                            bool viewManFlagsDisabled = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);

                            // Design-Konstruktion (solange alles temporär ist)
                            try
                            {
                                Document.ViewManRemove(this, false);
                                OnParentChanged();
                                ConstructSolidGeometry();
                                Document.ViewManInsert(this, false);

                                // Dach-Kante aktualisieren (es dürfen nur keine permanenten Daten verändert werden (rec = true),
                                // da rec = true bei Baugruppen höher aber Wandhöhe geändert wird
                                FireBaseObjectModifiedEvent(BaseObjectEventDescription.Modified, null, true);
                            }
                            finally
                            {
                                if (viewManFlagsDisabled)
                                    Document.EnableAllViewMans(true);
                            }
                        }
                        break;
                    case BaseObjectEventDescription.Moved:
                        if (!eventArgs.Reactive)
                        {
                            OnParentChanged();
                            ConstructSolidGeometry();
                        }
                        break;
                }
            }
        }

        #endregion

        #region IAreaProvider, IVolumeProvider

        public double GetArea(params object[] options)
        {
            Poly2 pl = CreateContourPoly();
            if (pl != null)
                return pl.Area;
            return 0.0;
        }

        public AreaResult GetAreaResult(params object[] options)
        {
            Poly2 pl = CreateContourPoly();
            if (pl != null)
                return FormulaCreator.CreateAreaResult(new Poly3Ex(new Poly3(pl)));
            return null;
        }

        public double GetVolume(params object[] options)
        {
            Solid tmpSolid = CreateOpeningSolid();
            double res = tmpSolid.Volume();
            tmpSolid.Dispose();
            return res;
        }

        public VolumeResult GetVolumeResult(params object[] options)
        {
            return FormulaCreator.CreateVolumeResult(CreateOpeningSolid());
        }

        #endregion

        #region IRoofElement

        public virtual void SetParentRoofCrease(RoofCrease roofCrease)
        {
            parentRoofCrease = roofCrease;
        }

        public virtual void OnParentRebuilt()
        {
        }

        public virtual void OnParentChanged()
        {
            parentDepthOffset = defaultParentDepthOffset; // default-Wert für andere Parents
            if (Parent != null)
            {
                BaseRoof roofEl = Parent as BaseRoof;
                if (roofEl != null)
                {
                    parentDepthOffset = roofEl.RoofProps.CladdingProps.CladdingThickness;
                }
            }
        }

        #endregion

        #region IRoofElement

        /// <summary>
        /// Liefert die durch Normale und Translation gebildete Plane auf Basis der Welt-Koordinaten-Senkrechte.
        /// </summary>
        public virtual Plane GetRefPlane()
        {
            Vector3 refPoint = transformation.ExtractTranslate();
            return new Plane(refNormal, refPoint);
        }

        /// <summary>
        /// Erzeugt den Draufsicht-Umissumriss (ohne eigene Translation).
        /// </summary>
        public virtual Poly3 GetTopViewPoly()
        {
            Poly2 pl;
            if (panelContour == null)
            {
                // verwende Quadrat, falls keine Kontur gesetzt ist
                pl = Poly2.CreateShapeRectangular(Width, Height);
            }
            else
            {
                BaseRoofPanelContour tmpContour = (BaseRoofPanelContour)panelContour.Clone();
                tmpContour.ScaleTo(Width, Height);
                pl = tmpContour.GetPolygon();
            }
            pl.Winding = NumUtil.WindingRule.CounterClockwise;
            if (!NumUtil.NearZero(refNormalRotation))
                pl.Rotate(refNormalRotation);

            // rekonstruiere 3D-Polygon
            Poly3 res = pl.Raise(NumUtil.AxisType.Y, Plane.planeXZ);

            // aus 3D-Polygon um Rotation in XY-Ebene drehen
            res.Rotate(Vector3.zeroVector, Vector3.unitX, -(RefNormalRotationXY + NumUtil.PI_Half));

            return res;
        }

        /// <summary>
        /// Liefert die Durchbruchpolygone des Dachs, wird von RoofCutter verwendet
        /// </summary>
        public Poly3ExList GetOpeningPolys()
        {
            if (openingPolys != null)
                return openingPolys.Copy();
            else
                return null;
        }

        #endregion

        #region Properties

        #region public Properties

        public BaseRoofPanelContour PanelContour
        {
            get { return panelContour; }
        }

        public Vector3 RefNormal
        {
            get { return refNormal; }
        }

        public double RefNormalRotation
        {
            get { return refNormalRotation; }
        }

        /// <summary>
        /// Diese Eigenschaft liefert die Drehung in der XY-Ebene zurück
        /// </summary>
        public double RefNormalRotationXY
        {
            get { return GetNormalRotationXY(refNormal); }
        }

        /// <summary>
        /// Diese Eigenschaft liefert die Drehung in der Z-Ebene zurück
        /// </summary>
        public double RefNormalRotationZ
        {
            get { return GetNormalRotationZ(refNormal); }
        }

        /// <summary>
        /// Gibt die Matrix mit der XY-Ebenen-Winkeldrehung und der Z-Winkeldrehung an.
        /// Sie ist dazu da um OpeningPolys auf ihre vorgegebene normale zu drehen.
        /// </summary>
        public Matrix4 RefNormalRotationMatrix
        {
            get
            {
                if (NumUtil.NearEqual(refNormal.z, 1.0) || NumUtil.NearEqual(refNormal.z, -1.0))
                {
                    return new Matrix4();
                }
                else
                {
                    // Bringt den z/wert der normalen auf 0 ohne die ursprüngliche richtung zu ändern.
                    Vector3 new_refNormal = new Vector3(refNormal.x, refNormal.y, 0.0);
                    new_refNormal.Normalize();

                    double angelToRotateZ = new_refNormal.GetAngleTo(Vector3.unitY);

                    if (new_refNormal.x < 0.0f)
                    {
                        angelToRotateZ *= -1.0f;
                    }

                    Matrix4 mtrx = Matrix4.RotationX(new_refNormal.GetAngleTo(refNormal));
                    mtrx.PostConcat(Matrix4.RotationZ(angelToRotateZ));

                    return mtrx;
                }
            }
        }

        /// <summary>
        /// Liefert das Volumen-Solid mit Eigentranslation zurück
        /// </summary>
        public Solid OpeningSolid
        {
            get { return openingSolid; }
        }

        public RoofCrease ParentRoofCrease
        {
            get { return parentRoofCrease; }
        }

        public double ParentDepthOffset
        {
            get { return parentDepthOffset; }
        }

        /// <summary>
        /// Gibt an ob RoofPanel sich an den eigenständig optimiert
        /// oder ob die Optimierung von außen gesetzt wird.
        /// </summary>
        public bool AutoValidateRoofCrease
        {
            get { return autoValidateRoofCrease; }
            set { autoValidateRoofCrease = value; }
        }

        public bool CutsOutRoofCladding
        {
            get 
            {
                BaseRoofPanelProperties rProps = RoofPanelProps;

                return rProps != null && rProps.PositionType == BaseRoofPanelProperties.RoofPanelPositionType.OnConstruction;
            }
        }

        #endregion

        #endregion

        #region ISerializable Members

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("RefNormal", refNormal);
            info.AddValue("RefNormalRotation", refNormalRotation);
        }

        #endregion

        #region IAnchorPointsProvider

        public Vector3List AnchorPoints
        {
            get { return anchorPoints; }
        }

        #endregion

        #region IToggleController

        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
        {
            // im bisher eingenommen 2D-Zustand toggeln zu können
            double w = Width;
            double h = Height;
            if (NumUtil.NearZero(w) || NumUtil.NearZero(h))
                return false;
            toggleOffsets.Add(new Vector3(-.5 * w, 0, -.5 * h));
            toggleOffsets.Add(new Vector3(.5 * w, 0, -.5 * h));
            toggleOffsets.Add(new Vector3(.5 * w, 0, .5 * h));
            toggleOffsets.Add(new Vector3(-.5 * w, 0, .5 * h));
            return true;
        }

        public override void TransformToggleOffset(Vector3 toggleOffset)
        {
            if (toggleOffset.NearEqual(Vector3.zeroVector))
                return;

            // die toggleOffsets durch Rotation von refNormal ebenfalls transformieren 
            toggleOffset.Transform(RefNormalRotationMatrix);
        }

        #endregion

        #region Implementation

        /// <summary>
        /// Transformier das gegebene Solid um die Normalen-Axen.
        /// </summary>
        internal void RotateSolid(Solid s)
        {
            if (s == null)
                return;

            s.Rotate(RefNormalRotationXY, 0, 0);
            s.Rotate(0, 0, RefNormalRotationZ);

            // Eigen-Translation wird bei Solid-Erzeugung nicht berücksichtigt, also extra durchführen
            Vector3 men = transformation.ExtractTranslate();
            s.Translate(men);
        }

        /// <summary>
        /// Prüft ob das Panel auf einer Wand liegt. Falls nicht wird es fest auf eine Wand gesetzt.
        /// Dies ist wichtig, da z.B. ein Wallcutter nur das ausschneidet was auch auf der Wand liegt.
        /// Falls das Panel eine Parent hat, wird die Überprüfung nicht durchgeführt.
        /// </summary>
        /// <returns>
        /// true, falls das Panel auf einer Wand liegt (oder gesetzt wird),
        /// false, falls das Panel auf keiner Wand liegt.
        /// </returns>
        protected virtual bool ValidateParent()
        {
            IAECElement p = Parent;

            // Höher-Parent muss Wand sein
            Vector3 translation = transformation.ExtractTranslate();
            BaseWall rp = null;

            ObjectDetectionArgs odArgs = new ObjectDetectionArgs();

            // Umstellung - include auf BaseWall
            odArgs.IncludeTypes.Add(typeof(BaseWall));

            // im aktiven Design Foil suchen
            odArgs.ActiveFoil = objectFoil;

            if (Application.ActiveViewMap is IViewMapGeo)
                // Um die Bugs 1587,1592,1593,1594,1608 zu lösen wurde auf ObjectUnderCursor() umgestellt
                rp = ((IViewMapGeo)Application.ActiveViewMap).ObjectUnderCursor(translation, odArgs) as BaseWall;

            // bei z.B. BusinessElementRoof gibt es eine Verschiebung im In-Raum, beim Bugfix
            // 1619([BENUTZERDATENERFASSUNG] Falscher Parent beim Element wird auf diese Wand nur die Öffnung geschnitten) hilft das:
            if (rp != null && !rp.IsInsertionWall)
                rp = null;

            if (p != rp && rp != null)
            {
                rp.Document.ViewManRemove(rp, false);
                objectDocument.ViewManRemove(this, false);

                rp.AddChildElement(this, false);

                rp.Document.ViewManInsert(rp, false);
                objectDocument.ViewManInsert(this, false);
                return true;
            }

            return false;
        }

        /// <summary>falls eine Öffnung ist muss diese noch im 2D gefüllt werden</summary>
        protected void InsertOpeningFilling2DRep(ViewMan2D viewMan, RoofPanelRepresentationProperties representationProps, Poly3 topViewPoly)
        {
            if (!(viewMan is ViewManTopView))
                return;

            V2DPolygon polygon = new V2DPolygon(new Poly2(topViewPoly, NumUtil.AxisType.Z), representationProps.FillProps, LineProperties.Empty, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.ObjectTransformable | V2DObjectBehaviorFlags.NeedsNoTransform);
            polygon.Transform(transformation.Matrix);
            viewMan.InsertV2DObject(this, polygon);
        }

        /// <summary>Erzeugt das Solid des Durchbruchs.</summary>
        protected virtual Solid CreateOpeningSolid()
        {
            BaseRoofPanelProperties rProps = RoofPanelProps;

            Poly2 ns = CreateContourPoly(); // CreateContourPoly() kann null sein!!!!
            ns.Winding = NumUtil.WindingRule.Clockwise;
            Poly3 topViewPoly = new Poly3(ns); // in XY-Ebene
            Solid res = new Solid(); // Basis-Solid
            res.Sweep(topViewPoly, Vector3.unitZ * Depth);

            if (rProps != null)
            {
                // Translationsoffset
                double offsetZ = 0.0;
                if (rProps.PositionType == BaseRoofPanelProperties.RoofPanelPositionType.OnConstruction)
                    offsetZ += parentDepthOffset; // Z-Offset abhängig von Dacheindeckung
                offsetZ += rProps.DepthOffset;
                if (!NumUtil.NearZero(offsetZ))
                    res.Translate(0, 0, offsetZ);
            }
            return res;
        }

        private Poly2 CreateContourPoly()
        {
            Poly2 res;
            if (panelContour == null)
            {
                // verwende Quadrat, falls keine Kontur gesetzt ist
                res = Poly2.CreateShapeRectangular(Width, Height);
            }
            else
            {
                BaseRoofPanelContour tmpContour = (BaseRoofPanelContour)panelContour.Clone();
                tmpContour.ScaleTo(Width, Height);
                res = tmpContour.GetPolygon();
            }
            if (!NumUtil.NearZero(refNormalRotation))
                res.Rotate(refNormalRotation);
            return res;
        }

        /// <summary>
        /// Setzt oben und unten im Poly Snap-Punkte.
        /// </summary>
        private Boolean SetAnchorPoints()
        {
            // Loeschen
            anchorPoints.Clear();

            // Mitte des Top- und Bottom-Polygons
            Poly3 top = GetTopViewPoly();
            Poly3 bottom = new Poly3(top);

            // 3D Snap - Punkte im Dach
            // Punkte auf das Top-Polygon um die h/2 nach unten setzen und mit der Transformation verschieben
            top.Translate(0, 0, -.5 * Height);
            top.Transform(transformation.Matrix);
            anchorPoints.AddRange(top.Points);

            // Punkte auf das Bottom-Polygon um die h/2 setzen und mit der Transformation verschieben
            bottom.Translate(0, 0, .5 * Height);
            bottom.Transform(transformation.Matrix);
            anchorPoints.AddRange(bottom.Points);

            return true;
        }
        
        #endregion

        #region Public Methods

        /// <summary>
        /// Berechnet den XY-Winkel der Normale. 0 Grad liegt bei (0;0;1),
        /// dazu kommt bspw. (0;-1;0) mit 90 Grad.
        /// Falls die Normale auf der XY-Ebene liegt wird 90 Grad zurückgegeben
        /// man erhält eine "Wand/Fenster-Normale".
        /// </summary>
        /// <param name="normal">die Normale</param>
        /// <returns>Den Winkel im Bogenmaß zwischen 0 und PI</returns>
        public static double GetNormalRotationXY(Vector3 normal)
        {
            if (normal.NearEqual(Vector3.zeroVector))
                return 0;
            else if (normal.NearEqual(Vector3.unitZ) || normal.NearEqual(Vector3.negativeUnitZ))
                return 0;
            else
            {
                Vector3 n = new Vector3(normal.x, normal.y, 0);
                return normal.GetAngleTo(n) - NumUtil.PI_Half;
            }
        }

        /// <summary>
        /// Berechnet den Z-Winkel der Normale. 0 Grad liegt bei (0;-1;0).
        /// Der Winkel kann zwischen PI und -PI liegen.
        /// Falls die Normale auf der Z-Achse liegt wird 0 Grad zurückgegeben,
        /// da die XY-Winkel auf die Dachfläche bezogen ist (also xy=0 z=0).
        /// </summary>
        /// <param name="normal">Die Normale</param>
        /// <returns></returns>
        public static double GetNormalRotationZ(Vector3 normal)
        {
            if (normal.NearEqual(Vector3.zeroVector) ||
                normal.NearEqual(Vector3.unitZ) ||
                normal.NearEqual(Vector3.negativeUnitZ))
            {
                return 0.0;
            }
            else
            {
                return (new Vector2(normal.x, normal.y).Angle - NumUtil.PI_Half) * -1;
            }
        }

        /// <summary>
        /// Versucht eine RoofPanel-Kontur aus der FCS zu lesen. Wirft keine Exeption.
        /// </summary>
        /// <param name="sceneNode">der Knoten der Szene (Konnektor)</param>
        /// <returns>liefert die Kontur bzw. null falls es keine gibt</returns>
        public static BaseRoofPanelContour ReadRoofPanelChunkFromSceneNode(ISceneNode sceneNode)
        {
            if (sceneNode == null)
                return null;

            BaseRoofPanelContour res = null;
            // falls nicht vorhanden null zurückgeben
            foreach (FileChunk nvChunk in sceneNode.NonVisualChunks)
            {
                if (nvChunk.ChunkID == BrivelinChunkIDs.CYG_CHUNK_ID_ROOF_PANEL)
                {
                    try
                    {
                        // falls mehrere vorhanden sind ist das ein Fehler in der Datei
                        res = ReadRoofPanelChunk(nvChunk);
                        break;
                    }
                    catch (Exception e)
                    {
                        Logging.Log(null, "ReadRoofPanelChunkFromSceneNode", e.ToString(), LoggingType.Warning);
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// Versucht aus dem FileChunk die RoofPanel-Kontur zu lesen. Wirft keine Exceptions.
        /// </summary>
        /// <param name="fileChunk">der FileChunk einer FCS-Datei</param>
        /// <returns>die gelesene RoofPanel-Kontur oder NULL wenn Fehler beim Lesen</returns>
        public static BaseRoofPanelContour ReadRoofPanelChunk(FileChunk fileChunk)
        {
            if (fileChunk == null ||
                fileChunk.ChunkID != BrivelinChunkIDs.CYG_CHUNK_ID_ROOF_PANEL)
                return null;

            BaseRoofPanelContour res = null;

            try
            {
                // von FCS-file-Stream auf File legen (fileChunk.Stream/fileReader ist wg Übersetzung nicht mehr auf MemoryStream)
                BinaryReader fileReader = fileChunk.OpenRead();

                // Typename auslesen
                fileReader.ReadString();

                Int32 viewLength = fileReader.ReadInt32();
                byte[] viewBuffer = fileReader.ReadBytes(viewLength);
                MemoryStream buffer = new MemoryStream(viewBuffer);
                res = (BaseRoofPanelContour)Brivelin.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(buffer);
                buffer.Close();
            }
            catch (Exception e)
            {
                Logging.Log(null, e);
            }
            finally
            {
                fileChunk.Close();
            }
            return res;
        }

        /// <summary>
        /// Versucht einen RoofPanel-Konturstream zu schreiben.
        /// </summary>
        /// <param name="contour">Konstruktion, deren Stream geschrieben werden soll</param>
        /// <returns>liefert den erzeugten FileChunk zurück oder null falls ein Fehler auftritt</returns>
        public static FileChunk WriteRoofPanelChunk(BaseRoofPanelContour contour)
        {
            // ohne Kontur kein chunk
            if (contour == null)
                return null;

            FileChunk res = null;
            try
            {
                // Buffer für FileChunk erzeugen
                MemoryStream memoryStream = new MemoryStream();
                BinaryWriter writer = new BinaryWriter(memoryStream);

                // Typename schreiben
                writer.Write(contour.GetType().AssemblyQualifiedName);

                // Versuche Konstruktionsinfo-Struktur zu serialisieren
                MemoryStream memoryStreamContour = new MemoryStream();
                Brivelin.PrilaZo.Serialization.Util.DefaultFormatter.Serialize(memoryStreamContour, contour);

                // auf MemoryStream speichern
                writer.Write((Int32)memoryStreamContour.Length);
                writer.Write(memoryStreamContour.GetBuffer(), 0, (Int32)memoryStreamContour.Length);
                memoryStreamContour.Close();

                res = new FileChunk(BrivelinChunkIDs.CYG_CHUNK_ID_ROOF_PANEL, memoryStream.ToArray());

                memoryStream.Close();
            }
            catch (Exception e)
            {
                Logging.Log(null, e);
            }
            return res;
        }


        #endregion

    }
}
