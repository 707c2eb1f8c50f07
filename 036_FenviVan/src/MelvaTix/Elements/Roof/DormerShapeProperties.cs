/*
 * Holds the properties of a dormer shape and builds its live 3D preview. For the preview,
 * GetDormerRoof places a cloned dormer on a temporary roof built over the parent section's
 * reference edge, and the roof's solids are added to the dormer before it is shown. RoofSections
 * returns the template sections while cursoring. Otherwise it returns a cache filled lazily from
 * the parent dormer's roof sections, which ClearBuffer resets.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.Elements.Roof
{
    [Serializable]
    public class DormerShapeProperties : DormerBaseProperties
    {
        /// <summary>
        /// Cache behind RoofSections. It is null until first read and again after ClearBuffer.
        /// </summary>
        private RoofSectionList roofSections;
        private bool isCursoring;

        public DormerShapeProperties(eDormerTypes typ) : base(typ, typeof(BaseDormerShape))
        {
        }

        public DormerShapeProperties(eDormerTypes typ, RoofSection parentSection, Vector2 localPosition) : base(typ, parentSection, localPosition)
        {
        }

        public DormerShapeProperties(DormerShapeProperties source) : base(source)
        {
            // The cache is not copied, so the copy rebuilds its sections from its own parent.
            roofSections = null;
            isCursoring = source.isCursoring;
        }

        public DormerShapeProperties(DormerBaseProperties source, eDormerTypes typ, RoofSection parentSection, Vector2 localPosition) : base(source, typ, parentSection, localPosition)
        {
        }
    
        public DormerShapeProperties(DormerBaseProperties source, bool cursoring) : base(source)
        {
            roofSections = null;
            isCursoring = cursoring;
        }

        protected DormerShapeProperties(SerializationInfo a, StreamingContext b) : base(a, b)
        {
        }

        public override object Clone()
        {
            return new DormerShapeProperties(this);
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            DormerShapeProperties rs = destination as DormerShapeProperties;
            if (rs != null)
            {
                // The cursoring flag is copied before the base values.
                rs.IsCursoring = this.IsCursoring;
            }
            base.CopyValuesTo(destination);
        }

        /// <summary>
        /// Builds a temporary roof shape whose footprint is a rectangle along the reference edge:
        /// edge length by 5 in the frame made from the edge's two points. The method also changes
        /// thisDormer, clearing its story and re-parenting it to the new first section.
        /// </summary>
        private BaseRoof GetDormerRoof(BaseDormerShape thisDormer)
        {
            Poly3 tmp_poly = new Poly3();

            Vector3 va = this.ParentSection.ReferenceEdge.p1;
            Vector3 vb = this.ParentSection.ReferenceEdge.p2;

            Matrix34 m = Matrix34.FromTwoPoints(va, vb);
            double length = this.ParentSection.ReferenceEdge.Length;

            tmp_poly.Points.Add(m.MultPoint(new Vector3()));
            tmp_poly.Points.Add(m.MultPoint(new Vector3(length, 0, 0)));
            tmp_poly.Points.Add(m.MultPoint(new Vector3(length, 5, 0)));
            tmp_poly.Points.Add(m.MultPoint(new Vector3(0, 5, 0)));

            RoofShapeProperties shapeProps =
                 thisDormer.ParentRoof.Properties.GetTypedObject(typeof(RoofShapeProperties)) as RoofShapeProperties;

            BaseRoofShape x = new BaseRoofShape(
                thisDormer.Document,
                thisDormer.ParentStory,
                tmp_poly,
                shapeProps);

            // Both the dormer and the temporary roof lose their story once the roof has been
            // constructed.
            thisDormer.ParentStory = null;
            x.ParentStory = null;

            // The first child section takes the structure of the dormer's parent section. Returns
            // null if that child is not a roof section.
            BaseRoofSection base_sec = x.Children[0] as BaseRoofSection;
            if (base_sec == null)
            {
                return null;
            }
            base_sec.ChangeSectionShapeStructure(thisDormer.DormerProperties.ParentSection as FenviVan.MelvaTix.IxreTia.Section);

            BaseObjectCollList secs = x.FindChildren(typeof(BaseRoofSection), false);
            // Every section after the first has its last direct crease set to a pitch of π/2,
            // which is 90 degrees. A failure in one section is logged and the loop moves on.
            for(int i = 1; i < secs.Count; i++)
            {
                try
                {
                    BaseRoofSection sec = secs[i] as BaseRoofSection;
                    if (sec == null)
                    {
                        continue;
                    }
                    BaseObjectCollList cr = sec.FindChildren(typeof(BaseRoofCrease), false);
                    BaseRoofCrease crease = cr[cr.Count - 1] as BaseRoofCrease;
                    if (crease != null)
                    {
                        crease.CreaseProperties.Data.Pitch = Math.PI / 2;
                    }
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
                
            }
            thisDormer.ParentSection = (RoofSection)base_sec.SectionProperties.Data;
            base_sec.AddChildElement(thisDormer, false);
            DormerShapeProperties dp = thisDormer.DormerProperties as DormerShapeProperties;
            if (dp != null)
            {
                dp.SetOpposides();
            }
            thisDormer.SetSectionCoordinates(base_sec);

            return x;
        }

        private BaseDormerShape CreateThisDormerPreview()
        {
            try
            {
                BaseDormerShape thisDormer = null;
                // The dormer that owns these properties is cloned with its children and given the
                // current dialog values, so the preview never changes the real dormer.
                BaseDormerShape theirDormer = this.Parent as BaseDormerShape;
                if (theirDormer != null)
                {
                    thisDormer = theirDormer.CloneWithChildren(null, true, null, true) as BaseDormerShape;
                    if (thisDormer != null)
                    {
                        thisDormer.DormerProperties.CopyValuesFrom(this);
                    }
                }

                BaseRoofShape roof = this.GetDormerRoof(thisDormer) as BaseRoofShape;
                if (roof == null)
                {
                    return null;
                }
                // Surfaces are rebuilt before the solids are constructed, and those solids are
                // then added to the cloned dormer for display.
                roof.RebuildSurfaces(true);
                roof.ConstructSolidGeometryEx(false, false);

                if (thisDormer != null)
                {
                    foreach (Torvolio.CySolid.Solid sol in roof.Solids)
                    {
                        thisDormer.Solids.Add(sol);                        
                    }
                }

                this.PreviewObject = thisDormer;
                this.Preview3D.Tag = this.PreviewObject;
                return this.PreviewObject as BaseDormerShape;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return null;
            }
        }

        public override void CreatePreviewObject()
        {
            try
            {
                if (this.Preview3D != null)
                {
                    BaseDormerShape td = this.CreateThisDormerPreview();

                    this.Preview3D.Scene.ClearScene();
                    // A null preview dormer throws here, and the exception is caught and logged
                    // below.
                    this.Preview3D.Scene.AddObject(((BaseDormerShape)td).CreateVisualizationObject());
                    this.Preview3D.ShowAll();
                }
            }
            catch(Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        public override void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            try
            {
                if(this.Preview3D != null)
                {
                    BaseDormerShape td = this.CreateThisDormerPreview();
                    this.Preview3D.Scene.ClearScene();
                    this.Preview3D.Scene.AddObject(((BaseDormerShape)td).CreateVisualizationObject());
                    this.Preview3D.Refresh();
                }
            }
            catch(Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        protected override void SetOpposides()
        {
            // Clearing the cache first makes the section count below come from the current
            // children.
            this.ClearBuffer();
            // Opposite sections are linked both ways only when there are exactly three sections.
            if (this.RoofSections.Count == 3)
            {
                this.SecLeft.OppositeSection = this.SecRight;
                this.SecRight.OppositeSection = this.SecLeft;
            }
        }

         public void ClearBuffer()
        {
            roofSections = null;
        }

        /// <summary>
        /// While cursoring, the template sections are always returned. Otherwise the cache is
        /// filled once from the parent dormer's direct section children, skipping duplicates. If no
        /// sections are found, the template is returned and the cache stays empty, so the next read
        /// searches again.
        /// </summary>
        public override RoofSectionList RoofSections
        {
            get
            {
                if (IsCursoring)
                {
                    return TemplateRoofSections;
                }
                if (roofSections == null)
                {
                    roofSections = new RoofSectionList(3);
                }
                if (roofSections.Count < 1)
                {
                    BaseDormerShape dorm = this.Parent as BaseDormerShape;
                    if (dorm != null)
                    {
                        foreach (BaseObject bo in dorm.FindChildren(typeof(BaseRoofSection), false))
                        {
                            BaseRoofSection s = (BaseRoofSection)bo;
                            if (!roofSections.Contains((RoofSection)s.SectionProperties.Data))
                            {
                                roofSections.Add((RoofSection)s.SectionProperties.Data);
                            }
                        }
                    }
                    if (roofSections.Count < 1)
                    {
                        return TemplateRoofSections;
                    }
                }
                return roofSections;
            }
        }
        public bool IsCursoring { get => isCursoring; set => isCursoring = value; }
    }
}
