/*
 * Collects solar panel data from a document into a SolarResultProperties set, as an object that
 * has no drawing of its own. Rebuild scans the elements held in each foil of the document group.
 * Each solar area, and each solar panel or plant of the standard panel type, becomes a
 * PlantSection oriented against north, and equal sections are merged by adding their module
 * counts. Compute then hands the calculation to the properties. After deserialization,
 * OnReconstructReferences runs Rebuild and then Compute(false), so the results are recalculated
 * from the current document.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.Serialization;

using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win;

using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyVisu;

namespace Torvolio.PlugIns.SolarPlants
{
    /// <summary>
    /// Klasse für gesamte Anlage.
    /// </summary>
    [Serializable()]
    public class BaseSolarData : BaseObject
    {
        /// <summary>
        /// Clones each entry of propsList whose BaseObjectType is exactly BaseSolarData. Entries
        /// that are not BaseProperties, or that belong to another type, are skipped. A matching
        /// entry that is not a CyDialogData makes the cast throw.
        /// </summary>
        public BaseSolarData(Document doc, System.Collections.IList propsList)
            :base(doc)
		{
			System.Type objType = typeof( BaseSolarData );
            foreach (object props in propsList)
            {
                BaseProperties bp = props as BaseProperties;
                if (bp != null && bp.BaseObjectType == objType)
                    objectProps.Add((BaseProperties)((CyDialogData)bp).Clone());
            }			
		}
		/// <summary>
		/// Copy constructor used by both Clone and CloneUndo; the base constructor does all the
		/// copying.
		/// </summary>
		public BaseSolarData(BaseSolarData source)
            :base(source)
        {
        }
		/// <summary>
		/// Deserialization constructor; sections are rebuilt later, in OnReconstructReferences.
		/// </summary>
		public BaseSolarData(SerializationInfo info, StreamingContext context)
            :base(info, context)
		{
        }
        /// <summary>
        /// Changes to other objects are ignored here; results change only through Rebuild and
        /// Compute.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            return;
        }
        /// <summary>
        /// The object draws nothing in 2D or 3D and has no outline polygon.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
		{
		}
        public override void Insert3DRep(ViewMan3D viewMan)
        {
        }
        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            return null;
        }
        /// <summary>
        /// No modification applies to this object.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            return false;
        }
        /// <summary>
        /// Clone assigns a fresh Guid so the copy counts as a separate object, while CloneUndo
        /// assigns none, for undo snapshots.
        /// </summary>
        public override object Clone()
        {
            BaseSolarData field = new BaseSolarData(this);
            field.objectGuid = System.Guid.NewGuid();
            return field;
        }
        public override object CloneUndo()
		{
			return new BaseSolarData( this );
		}
        public override string GetTypeName(Torvolio.CyGUI.Base.TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case CyGUI.Base.TypeNameCase.Plural: return Resources.Strings.strSolarDataPlural;
                case CyGUI.Base.TypeNameCase.Genitive: return Resources.Strings.strSolarDataGenitive;
                default: return Resources.Strings.strSolarDataSingular;
            }
        }
        /// <summary>
        /// Order matters: the base call restores references before Rebuild walks the document, and
        /// Rebuild must run before Compute so that Compute works on the newly collected sections.
        /// </summary>
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
            Rebuild();
            Compute(false);
        }

        /// <summary>
        /// Null when no SolarResultProperties set is attached; the members below then do nothing or
        /// report empty.
        /// </summary>
        public SolarResultProperties Props
        {
            get
            {
                return objectProps.GetTypedObject(typeof(SolarResultProperties)) as SolarResultProperties;
            }
        }

        /// <summary>
        /// Empty when properties are missing, or when there are zero modules and a near-zero module
        /// area; 0 modules with an area of 12.5 is not empty.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                SolarResultProperties props = Props;
                if (props == null)
                    return true;

                if (props.NumberOfModules == 0 &&
                    Util.NearZero(props.ModuleArea))
                {
                    return true;
                }
                return false;
            }
        }

        public void Rebuild()
        {
            SolarResultProperties props = Props;
            if (props == null)
                return;
            // Reinitializes the properties before sections are collected again.
            props.Initialize(true);

            // North defaults to negative Y; a north arrow in the document rotates it about Z by
            // the negative of the arrow's rotation.
            Vector3 northDir = new Vector3(Vector3.negativeUnitY);
            BNorthArrow northArrow = BNorthArrow.FindNorthArrow(objectDocument);
            if (northArrow != null && northArrow.Props != null)
                northDir.RotateZ(-northArrow.Props.Rotation);

            // Only the direct children of foils at the document group level are examined.
            foreach (IBaseObject i in objectDocument.DocumentGroup.BaseObjectList)
            {
                BFoil foil = i as BFoil;
                if (foil != null)
                {
                    foreach (IBaseObject j in foil.BaseObjectList)
                    {
                        BaseObject field = j as BaseObject;

                        PlantSection ps;
                        Flat.BaseSolarArea sa = field as Flat.BaseSolarArea;
                        if (sa != null)
                        {
                            ps = new PlantSection(props, sa, northDir);
                        }
                        else
                        {
                            BaseSolarPanel solar = field as BaseSolarPanel;
                            BaseSolarPlant solarPlant = field as BaseSolarPlant;
                            // Skips an element that is neither a solar panel nor a solar plant
                            // with properties, or whose panel type is not Standard. For example, a
                            // solar panel with a non-Standard type gets no section.
                            if ((solar == null || solar.SolarPanelProps == null) &&
                                (solarPlant == null || solarPlant.PanelProps == null) ||
                                (solar != null && solar.SolarPanelProps != null && solar.SolarPanelProps.PanelType != BaseRoofPanelProperties.RoofPanelType.Standard) ||
                                (solarPlant != null && solarPlant.PanelProps != null && solarPlant.PanelProps.PanelType != BaseRoofPanelProperties.RoofPanelType.Standard)
                                )
                            {
                                continue;
                            }

                            ps = new PlantSection(props, field as BaseRoofPanel, northDir);
                        }

                        // IndexOf relies on PlantSection equality, so an element whose properties
                        // match an existing section adds its modules to that section's count,
                        // and a new section is added only for an unseen combination.
                        int index = props.PlantSections.IndexOf(ps);
                        if (index >= 0)
                        {
                            props.PlantSections[index].NumberOfModules += ps.NumberOfModules;
                        }
                        else
                        {
                            props.PlantSections.Add(ps);
                        }
                    }
                }
            }
        }

        public void Compute(bool computeSections)
        {
            SolarResultProperties props = this.Props;
            if (props == null)
                return;
            props.Compute(computeSections);
        }
    }
}
