using System;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyMath;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore.Guides;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm;
using NineRays.Obfuscator;

namespace Brivelin.PlugIns.PsiThermIFC
{
    /// <summary>
    /// Element, an dem die IFC-Einstellungen hängen
    /// </summary>
    [Serializable]
    [NotObfuscate]
    public class IFCSettingsElement : BaseObject
    {
        #region Konstruktoren
 
        /// <summary>
        /// Constructor the host uses to create the element for a document. The class holds no state
        /// of its own, so only the base is set up.
        /// </summary>
        public IFCSettingsElement(Document doc)
            : base(doc)
        {

        }

        /// <summary>
        /// Copy constructor behind Clone and CloneUndo. Only base state is copied, because this
        /// class adds no fields.
        /// </summary>
        public IFCSettingsElement(IFCSettingsElement src)
            : base(src)
        {
		}
        
        /// <summary>
        /// Serialization constructor needed to load a [Serializable] element. Its signature must
        /// stay as it is for deserialization to find it.
        /// </summary>
        public IFCSettingsElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
		}
		#endregion

		#region Abstrakte Funktionen überschrieben (2D/3DRep)

		/// <summary>
        /// Das Element hat keine 2D-Repräsentation
        /// </summary>
        /// <param name="viewMan">Der Viewmanager in denen die Representaionen eingefügt werden sollten</param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
        }

        /// <summary>
        /// Das Element hat keine 3D-Repräsentation
        /// </summary>
        /// <param name="viewMan">Der Viewmanager in denen die Representaionen eingefügt werden sollten</param>
        public override void Insert3DRep(ViewMan3D viewMan)
        {

        }
		#endregion

		#region Andere overrides - CloneUndo, UpdateModified

		/// <summary>
        /// Erzeugt ein Objekt zur Wiederherstellung des Zustandes per Undo
        /// <para>Hierzu sollte so wenig wie möglich gespeichert werden</para>
        /// </summary>
		// CloneUndo - Erzeugt ein Objekt zur Wiederherstellung des Zustandes per Undo
		// - Hierzu sollte so wenig wie möglich gespeichert werden
		public override object CloneUndo()
        {
			// The undo snapshot is a full copy, which stays small because the element has no
			// fields of its own.
			return new IFCSettingsElement(this);
        }

        /// <summary>
        /// Erzeugt ein Objekt hiervon
        /// </summary>
        // Clone - Erzeugt ein Objekt hiervon
        public override object Clone()
        {
			return new IFCSettingsElement(this);
        }

        /// <summary>
        /// Abweichend von der Basisklasse soll das Objekt seine Repräsentationen nicht updaten und somit auch keine FireModifies-_Changed-Callbacks auslösen.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {

        }

        /// <summary>
        /// Programmabhängiger Schutz vor Modifiikation (zB vorm Lösche)
        /// </summary>
		// IsMutableBy - Programmabhängiger Schutz vor Modifiikation (zB vorm Lösche)
		public override bool IsMutableBy(Modifications modification)
        {
            // Returns false for every kind of modification, so the settings element can never be
            // changed or deleted through the program.
            return false;
        }
		#endregion

	}
}
