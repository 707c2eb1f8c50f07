/*
 * Holds two kinds of beam data: a tie-piece beam element and the properties object behind trim
 * cuts and cuts along beams. BeamTiePiece takes its cross-section and texture transform from its
 * beam properties and builds its geometry when it is created. BeamTrimCutProperties keeps the
 * beams to cut, one reference point per beam and up to two cut planes. It cuts clones of the beams
 * into a separate buffer and leaves the originals untouched. It also works as dialog data, copying
 * its values to and from other instances, and keeps a BaseBeamTrimCut preview object in a 3D
 * preview control in step with the dialog.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Controls;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CySolid;
using Torvolio.Preview;
using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Beams
{
    #region TIEPIECES
    /// <summary>
    /// BeamTiePiece
    /// </summary>
    [Serializable()]
    public class BeamTiePiece : BaseNcBeam
    {
        #region constructors

        /// <summary>
        /// BeamTiePiece
        /// </summary>
        /// <param name="doc"></param>
        /// <param name="properties"></param>
        public BeamTiePiece(Document doc, BaseNcBeamProperties properties)
            : base(doc, properties, true)
        {
            // The tie piece has solid geometry as soon as it is built from a document and
            // properties.
            ConstructSolidGeometry();
        }

        /// <summary>
        /// CopyConstructor
        /// </summary>
        /// <param name="src"></param>
        public BeamTiePiece(BeamTiePiece src)
            : base(src)
        {
        }

        /// <summary>
        /// BeamTiePiece
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public BeamTiePiece(System.Runtime.Serialization.SerializationInfo info,
            System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        #endregion

        #region interface ISerializable

        /// <summary>
        /// Adds nothing to what the base class serializes.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info,
            System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        #endregion

        #region interface ICloneable
        /// <summary>
        /// A clone gets a new guid so it counts as a separate object. CloneUndo below does not
        /// replace the guid, so the undo copy keeps whatever identity the copy constructor carries
        /// over.
        /// </summary>
        public override object Clone()
        {
            BeamTiePiece clone = new BeamTiePiece(this);
            clone.objectGuid = Guid.NewGuid();
            return clone;
        }
        public override object CloneUndo()
        {
            return new BeamTiePiece(this);
        }
        #endregion

        #region type identification

        /// <summary>
        /// Unknown cases fall through to the singular name; only Plural uses a different resource
        /// key.
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                default:
                case TypeNameCase.PreserveName:
                    return ResourceHelper.GetString("strBeamTiePiece");
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strBeamTiePieces");

                case TypeNameCase.Singular:
                    return ResourceHelper.GetString("strBeamTiePiece");
            }
        }

        #endregion

        #region technical properties

        public override eBeamDrawingType BeamDrawingType
        {
            get { return eBeamDrawingType.eBeamTiePiece; }
        }

        /// <summary>
        /// The cross-section is read straight from the beam properties, so a change to the
        /// properties' Height or Width shows here without any other update.
        /// </summary>
        public override double CrossSectionHeight
        {
            get { return BeamProperties.Height; }
        }

        public override double CrossSectionWidth
        {
            get { return BeamProperties.Width; }
        }

        public override Transform3D TextureTransform
        {
            get { return BeamProperties.TextureTransform; }
        }
        #endregion
    }
    #endregion

    #region TRIM CUT PROPERTIES
    /// <summary>
    /// Die Daten zur Schrägverlassung.
    /// </summary>
    public class BeamTrimCutProperties : AECProperties,
        ICyDialogPageProvider,
        ICyDialogPreviewProvider
    {
        #region fields
        /// <summary>
        /// The preview control and the preview element are created and shown by CreatePreviewObject
        /// and UpdatePreviewObject.
        /// </summary>
        private TorvolioPreview preview3D;
        private BaseBeamTrimCut previewObject;

        /// <summary>
        /// The beams to cut; they are never changed by the cut methods.
        /// </summary>
        private BaseObjectCollList m_baseObjects;
        /// <summary>
        /// Holds the cut clones of m_baseObjects and is exposed as ObjectsBuffer. Each cut call
        /// replaces it.
        /// </summary>
        private BaseObjectCollList m_previewObjects;

        /// <summary>
        /// Only the first two planes are used by the cut methods. Missing ones are passed on as
        /// null.
        /// </summary>
        private List<PlanePN> m_planeList;
        /// <summary>
        /// Indexed in parallel with m_baseObjects, so it needs at least as many entries as there
        /// are beams.
        /// </summary>
        private Vector3List m_RefPointsList;

        private Boolean m_addCut;
        private double m_distance;
        #endregion

        #region internal

        /// <summary>
        /// The first argument is the target. The object lists are cloned, while the plane list and
        /// reference point list are assigned directly, so both instances then share them.
        /// </summary>
        static void CopyValues(BeamTrimCutProperties c1, BeamTrimCutProperties c2)
        {
            c1.m_previewObjects = c2.m_previewObjects != null ? c2.m_previewObjects.Clone() as BaseObjectCollList : null;
            c1.m_baseObjects = c2.m_baseObjects != null ? (BaseObjectCollList)c2.m_baseObjects.Clone() : null;
            c1.m_addCut = c2.m_addCut;
            c1.m_distance = c2.m_distance;
            c1.m_planeList = c2.m_planeList;
            c1.m_RefPointsList = c2.m_RefPointsList;
        }
        #endregion

        #region constructors
        /// <summary>
        /// The sub type defaults to TrimCut. The sub type is what DialogTitle and SubType read
        /// back.
        /// </summary>
        public BeamTrimCutProperties()
            : base(typeof(BeamTrimCutProperties), (int)eBeamCutType.TrimCut)
        {

        }

        public BeamTrimCutProperties(Type baseObjTyp, eBeamCutType type)
            : base(baseObjTyp, (int)type)
        {
        }

        /// <summary>
        /// BeamTrimCutProperties.
        /// </summary>
        /// <param name="baseObjects"></param>
        /// <param name="refPoints"></param>
        /// <param name="planes"></param>
        /// <param name="type"></param>
        public BeamTrimCutProperties(BaseObjectCollList baseObjects,
                                            Vector3List refPoints,
                                            List<PlanePN> planes,
                                            eBeamCutType type)
                                            : base(typeof(BeamTrimCutProperties), (int)type)
        {
            m_baseObjects = baseObjects;
            m_RefPointsList = refPoints;
            m_planeList = planes;
        }

        /// <summary>
        /// CopyConstructor
        /// </summary>
        /// <param name="source"></param>
        public BeamTrimCutProperties(BeamTrimCutProperties source)
            : base(source)
        {
            if (source.m_baseObjects != null)
            {
                m_baseObjects = (BaseObjectCollList)source.m_baseObjects.Clone();
            }
            if (source.m_planeList != null)
            {
                m_planeList = source.m_planeList;
            }
            if (source.m_RefPointsList != null)
            {
                m_RefPointsList = source.m_RefPointsList;
            }
        }

        /// <summary>
        /// to initialize a new instance by deserialization (de-persistence)
        /// </summary>
        protected BeamTrimCutProperties(System.Runtime.Serialization.SerializationInfo info,
                                            System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
        #endregion
        #region CyDialogData
        /// <summary>
        /// TrimCut and CutAlongBeam get their own titles; any other sub type uses the base title.
        /// </summary>
        public override string DialogTitle
        {
            get
            {
                if ((eBeamCutType)SubType == eBeamCutType.TrimCut)
                    return ResourceHelper.GetString("strTrimCut");
                else if ((eBeamCutType)SubType == eBeamCutType.CutAlongBeam)
                    return ResourceHelper.GetString("strCutAlong");

                return base.DialogTitle;
            }
        }

        /// <summary>
        /// A destination of another type yields null from the as-cast and reaches the explicit
        /// exception.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            BeamTrimCutProperties destProp = destination as BeamTrimCutProperties;
            if (destProp == null)
                throw new BaseArgumentException("Parameter has not type 'RoofDraggingProperties'.", "destination");

            // The base data is copied first, then this class's fields, with destProp as the
            // target.
            base.CopyValuesTo(destination);
            BeamTrimCutProperties.CopyValues(destProp, this);

        }
        public override void CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            if (source == this)
                return;

            // Despite its name, destProp is the source here, and this instance receives the
            // values.
            BeamTrimCutProperties destProp = source as BeamTrimCutProperties;
            if (destProp == null)
                throw new BaseArgumentException("Parameter has not type 'RoofDraggingProperties'.", "source");

            base.CopyValuesFrom(source);
            BeamTrimCutProperties.CopyValues(this, destProp);

        }
        #endregion

        #region ICyDialogPageProvider Members
        /// <summary>
        /// No pages of its own are added; it only raises the adding and added events so that
        /// subscribers can add pages, and it always reports success.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs addDlgPagesEventArgs = new AddDialogPagesEventArgs(args);

            base.FireAddingDialogPages(addDlgPagesEventArgs);

            base.FireAddedDialogPages(addDlgPagesEventArgs);

            return true;
        }

        #endregion

        #region ICyDialogPreviewProvider
        public TorvolioPreview Preview3D
        {
            get
            {
                return this.preview3D;
            }
            set
            {
                this.preview3D = value;
            }
        }

        public object PreviewObject
        {
            get
            {
                return previewObject;
            }
        }

        /// <summary>
        /// The preview element is created once from these properties and stored in the control's
        /// Tag. Each call clears the scene, adds a fresh visualization and shows everything.
        /// </summary>
        public void CreatePreviewObject()
        {
            if (preview3D != null)
            {
                if (previewObject == null)
                {
                    previewObject = new BaseBeamTrimCut(this);
                    preview3D.Tag = previewObject;
                }
                preview3D.Scene.ClearScene();
                preview3D.Scene.AddObject((previewObject as BConstructionalElement).CreateVisualizationObject());

                preview3D.ShowAll();
            }
        }

        /// <summary>
        /// On later calls the existing preview element takes the changed data instead of being
        /// rebuilt. Any exception is caught and dropped, so a failed preview update does not
        /// interrupt the dialog.
        /// </summary>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            try
            {

                if (preview3D != null)
                {

                    if (previewObject == null)
                    {
                        previewObject = new BaseBeamTrimCut(this);
                        preview3D.Tag = previewObject;
                    }
                    else
                    {
                        previewObject.ApplyDataToObject(this, eventArgs);
                    }

                    preview3D.Scene.ClearScene();
                    preview3D.Scene.AddObject((previewObject as BConstructionalElement).CreateVisualizationObject());

                    preview3D.Refresh();
                }
            }
            catch (Exception e)
            {
                e.ToString();
            }
        }
        #endregion

        #region methods


        /// <summary>
        /// For each beam n, a clone is cut at reference point n with the first and, if present,
        /// second plane, using the given distance and add-cut flag. With one plane, for example,
        /// cutPlane2 stays null. The originals in Objects are not touched.
        /// </summary>
        public void CutBeams(double distance, bool addCut)
        {
            m_previewObjects = new BaseObjectCollList();

            for (int n = 0; n < m_baseObjects.Count; n++)
            {
                AECNcNodeElement clone = ((AECNcNodeElement)m_baseObjects[n]).Clone() as AECNcNodeElement;

                PlanePN cutPlane1 = null;
                PlanePN cutPlane2 = null;

                if (m_planeList.Count > 0)
                {
                    cutPlane1 = this.Planes[0];
                }
                if (m_planeList.Count > 1)
                {
                    cutPlane2 = this.Planes[1];
                }
                // The saw acts on the clone's Bough, which is what the cut changes.
                CncSaws.CNC_PlaceSaw(clone.Bough, m_RefPointsList[n], cutPlane1, cutPlane2, distance, addCut);

                m_previewObjects.Add(clone);
            }

        }
        /// <summary>
        /// Works like CutBeams but uses the valley/hip/ridge saw, which takes no distance or
        /// add-cut flag.
        /// </summary>
        public void CutAlongBeams(bool addCut)
        {
            m_previewObjects = new BaseObjectCollList();

            for (int n = 0; n < m_baseObjects.Count; n++)
            {
                AECNcNodeElement clone = ((AECNcNodeElement)m_baseObjects[n]).Clone() as AECNcNodeElement;

                PlanePN cutPlane1 = null;
                PlanePN cutPlane2 = null;

                if (m_planeList.Count > 0)
                {
                    cutPlane1 = this.Planes[0];
                }
                if (m_planeList.Count > 1)
                {
                    cutPlane2 = this.Planes[1];
                }
                CncSaws.CNC_PlaceSawValleyHipRidge(clone.Bough, m_RefPointsList[n], cutPlane1, cutPlane2);

                m_previewObjects.Add(clone);
            }
        }
        #endregion

        #region properties
        public BaseObjectCollList Objects
        {
            get { return m_baseObjects; }
            set { m_baseObjects = value; }
        }
        public BaseObjectCollList ObjectsBuffer
        {
            get { return m_previewObjects; }
            set { m_previewObjects = value; }
        }
        public List<PlanePN> Planes
        {
            get { return m_planeList; }
            set { m_planeList = value; }
        }
        public Vector3List RefPoints
        {
            get { return m_RefPointsList; }
            set { m_RefPointsList = value; }
        }

        public Boolean AddCut
        {
            get { return m_addCut; }
            set { m_addCut = value; }
        }
        public double Distance
        {
            get { return m_distance; }
            set { m_distance = value; }
        }


        /// <summary>
        /// Reads back the integer sub type passed to the base constructor as an eBeamCutType.
        /// </summary>
        public eBeamCutType SubType
        {
            get { return (eBeamCutType)subType; }
        }
        #endregion

        #region interface ICloneable
        public override object Clone()
        {
            return new BeamTrimCutProperties(this);
        }
        #endregion
    }
    #endregion
}
