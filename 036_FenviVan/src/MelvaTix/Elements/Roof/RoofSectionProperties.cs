#region Using directives

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Controls;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore.Controls;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

using System;
using System.Runtime.Serialization;
#endregion

namespace FenviVan.MelvaTix.Elements.Roof
{
	
	
	/// <summary>
	/// Eigenschaften des Aufgesattelten Elements.
	/// </summary>
	[Serializable]
	public class RoofSectionProperties : AECProperties
	{
		#region Fields

        /// <summary>
        /// Sektionsdaten
        /// </summary>
        private FenviVan.MelvaTix.IxreTia.Section m_Data;
        #endregion
		
		#region Constructors

        /// <summary>
        /// Initialisierung der Datenstruktur für ein Aufgesattelten Element für
        /// das BatiGras System.
        /// </summary>
        /// <param name="baseObjectType">Das zugrunde liegende Objekt.</param>
        /// <param name="line">Die Referenzkante an der das Dach aufgesattelt / eingefügt wird.</param>
        /// <param name="subType">Typ des Daches.</param>
        public RoofSectionProperties(Type baseObjectType, Line3 line, int subType) : base(baseObjectType, subType)
        {
            // The second argument of the Section constructor is passed as false here. Its meaning
            // is defined by Section.
            this.m_Data = new FenviVan.MelvaTix.IxreTia.Section(line, false);
        }

        public RoofSectionProperties(Type baseObjectType, Line3 line, int subType, FenviVan.MelvaTix.IxreTia.Section defaultSection) : base(baseObjectType, subType)
        {
            // The defaultSection argument must not be null: it is dereferenced here and again
            // below. Its creases are copied into the new section and then discarded by the Clear
            // on the next line.
            this.m_Data = new FenviVan.MelvaTix.IxreTia.Section(defaultSection);
            m_Data.RoofCreases.Clear();

            // Neue Falz erzeugen
            FenviVan.MelvaTix.IxreTia.Crease originalRoofCrease = this.m_Data.NewCrease() as FenviVan.MelvaTix.IxreTia.Crease;

            // Daten des ersten Elementes aus RoofCreases verwenden
            if (defaultSection.RoofCreases != null && defaultSection.RoofCreases.Count > 0)
                originalRoofCrease.CopyValuesFrom(defaultSection.RoofCreases[0] as FenviVan.MelvaTix.IxreTia.Crease);

            // Dafür wird nur die erste Falz zugwiesen.
            this.m_Data.RoofCreases.Add(originalRoofCrease);
            // The new reference edge replaces the one taken from defaultSection. It is a clone, so
            // later changes to line do not reach the section.
            this.m_Data.ReferenceEdge = line.Clone() as Line3;
        }

        /// <summary>
        /// Initialisierung der Datenstruktur für ein Aufgesattelten Element.
        /// </summary>
        /// <param name="baseObjectType">Das zugrunde liegende Objekt.</param>
        /// <param name="secData">Section Data</param>
        /// <param name="subType">Typ des Daches.</param>
        public RoofSectionProperties(Type baseObjectType, FenviVan.MelvaTix.IxreTia.Section secData, int subType)
            : base(baseObjectType, subType)
        {
            // The section is stored by reference, not copied. Changes made by the caller after
            // this point show up in this instance, and the reverse is also true.
            this.m_Data = secData;
        }

        /// <summary>
        /// Initialisierung der Datenstruktur für ein Aufgesattelten Element.
        /// </summary>
        /// <param name="source">A <see cref="RoofSectionProperties"/> instance that specifies the data to copy.</param>
        public RoofSectionProperties(RoofSectionProperties source)
            : base(source)
        {
            // Assign deep-clones the section data, so the copy and the source do not share Section
            // state.
            Assign(this, source);
        }

        /// <summary>
        /// Constructor for Serialization.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected RoofSectionProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // The key "data" must match the one written in GetObjectData.
            this.m_Data = (FenviVan.MelvaTix.IxreTia.Section)info.GetValue("data", typeof(FenviVan.MelvaTix.IxreTia.Section));
        } // RoofSectionProperties

        /// <summary>
        /// Populates the specified <see cref="T:System.Runtime.Serialization.SerializationInfo"></see> with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"></see> to populate with data.</param>
        /// <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext"></see>) for this serialization.</param>
        /// <exception cref="T:System.Security.SecurityException">The caller does not have the required permission.</exception>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            // The whole section is serialized under one key, so Section must itself be
            // serializable.
            info.AddValue("data", m_Data);
        } // GetObjectData

        /// <summary>
        /// Assigns the specified properties.
        /// </summary>
        /// <param name="a">a.</param>
        /// <param name="b">The b.</param>
        private static void Assign(RoofSectionProperties a, RoofSectionProperties b)
        {
            // This fails if b.m_Data is null. The result is null if Clone returns something other
            // than a Section.
            a.m_Data = b.m_Data.Clone() as FenviVan.MelvaTix.IxreTia.Section;
        }

        #endregion
		
		#region Public methods

        /// <summary>
        /// Creates a exact copy of this instance.
        /// </summary>
        /// <returns>
        /// The copy.
        /// </returns>
        public override object Clone()
        {
            // This is a deep copy through the copy constructor and Assign.
            return new RoofSectionProperties(this);
        } // Clone
		
		#endregion

        #region Indexers

        /// <summary>
        /// Sektionsdaten
        /// </summary>
        public FenviVan.MelvaTix.IxreTia.Section Data
        {
            // There is no setter, but the returned Section is the live instance and can be
            // modified by callers.
            get { return m_Data; }
        }

        #endregion
	}
	
} // FenviVan.MelvaTix.Elements.Roof
