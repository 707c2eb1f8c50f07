/*
 * Keeps editable pitch, overhang and height values for the creases of one roof section type.
 * RoofSectionCreases holds one CreaseInfo per crease. Assigning SectionType rebuilds that list
 * from the defaults a fresh RoofSection reports for the type, which discards any edited values.
 * CreaseInfo is a plain mutable holder of the three numbers.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyMath.Geo3D;
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa;
using Torvolio.PrilaZo.Configuration;

namespace ProjectWizard
{
    // roof wizard data class
    class RoofSectionCreases
    {
        private List<CreaseInfo> m_creaseInfoList;
        private RoofSectionType m_RoofSectionType;

        /// <summary>
        /// With create false only the type is stored and the list stays empty for the caller to
        /// fill; with create true the SectionType setter fills it from the type's defaults.
        /// </summary>
        internal RoofSectionCreases(RoofSectionType sectionType, bool create)
        {
            m_creaseInfoList = new List<CreaseInfo>();
            if (create)
                SectionType = sectionType;
            else
                m_RoofSectionType = sectionType;
        }
        internal List<CreaseInfo> CreaseInfoList
        {
            get { return m_creaseInfoList; }
        }

        internal RoofSectionType SectionType
        {
            get { return m_RoofSectionType; }
            set
            {
                m_RoofSectionType = value;
                m_creaseInfoList.Clear();
                // A throwaway section on an empty line exists only so that assigning its Type
                // yields the default creases; one CreaseInfo is added per crease, in the section's
                // order.
                RoofSection section = new RoofSection(new Line3());
                section.Type = m_RoofSectionType;
                foreach (RoofCrease crease in section.RoofCreases)
                    m_creaseInfoList.Add(new CreaseInfo(crease.Pitch, crease.Overhang, crease.Height));
            }
        }
    }

    // creases information
    class CreaseInfo
    {
        private double m_Pitch;
        private double m_Overhang;
        private double m_Height;

        internal CreaseInfo(double pitch, double overhang, double height)
        {
            m_Pitch = pitch;
            m_Overhang = overhang;
            m_Height = height;
        }
        internal double Pitch
        {
            get { return m_Pitch; }
            set { m_Pitch = value; }
        }

        internal double Height
        {
            get { return m_Height; }
            set { m_Height = value; }
        }

        internal double Overhang
        {
            get { return m_Overhang; }
            set { m_Overhang = value; }
        }
    }
}
