/*
 * Keeps a trimmer beam's per-side "geometric manual" state in sync with the
 * TimberReplacementProperties of the BaseRoofWindow or BaseChimney it references. The beam's side
 * comes from the "Position" attribute on its Bough ("Top", "Btm", "Lft" or "Rgt"), and the
 * "TiePieceLayer" attribute decides which replacement property block belongs to it. Change
 * notifications from a replacement copy that side's flag into bit 1 of the beam's ManuelStatus. In
 * the other direction, SetGeometricManuelFlags finds the referenced element through
 * GetParentReferencedElement and writes the beam's state into the matching side flag. Rebuild,
 * applied-data and modification events are what trigger SetGeometricManuelFlags.
 */
using System;
using System.Text;
using System.Diagnostics;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CyVisu;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.PrilaZo;

using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Beams
{
    [Serializable()]
    public class BeamTrimmerJoint : BaseNcBeam
    {
        #region Static Members
        /// <summary>
        /// Cached creation properties shared by every caller of GetBaseCreationNcBeamProperties.
        /// They are filled lazily on the first call and then handed out as the same instance, so
        /// changing the returned object affects later callers too.
        /// </summary>
        private static BaseNcBeamProperties mBaseCreationNcBeamProperties;
        #endregion

        #region Construction/Destruction
        public BeamTrimmerJoint(Document doc, BaseNcBeamProperties properties)
            : base(doc, properties)
        {
        }

        public BeamTrimmerJoint(BeamTrimmerJoint src)
            : base(src)
        {
        }

        /// <summary>
        /// The deserialization constructor adds no fields of its own. It must stay in step with
        /// GetObjectData, which also writes only the base state.
        /// </summary>
        public BeamTrimmerJoint(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {

        }
        #endregion

        #region ISerializable Members
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
        #endregion

        #region ICloneable Members
        /// <summary>
        /// A clone gets a fresh objectGuid so it exists as a separate object in the document.
        /// Without it, guid lookups such as FindBaseObjectByGuid could not tell the copy from the
        /// original.
        /// </summary>
        public override object Clone()
        {
            BeamTrimmerJoint clone;

            clone = new BeamTrimmerJoint(this);
            clone.objectGuid = Guid.NewGuid();

            return clone;
        }

        /// <summary>
        /// No new guid is assigned here, so an undo copy keeps the identity the copy constructor
        /// gives it.
        /// </summary>
        public override object CloneUndo()
        {
            return new BeamTrimmerJoint(this);
        }
        #endregion

        #region Type-Descriptions
        /// <summary>
        /// The default branch and singular return the same resource key, so any TypeNameCase other
        /// than plural yields the singular name.
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                default:
                    return ResourceHelper.GetString("strTrimmerJoint");
                case TypeNameCase.plural:
                    return ResourceHelper.GetString("strTrimmerJoints");
                case TypeNameCase.singular:
                    return ResourceHelper.GetString("strTrimmerJoint");
            }
        }
        #endregion

        #region IReplacementObject Members
        /// Wird IntendedForReplacement gesetzt
        /// hier wird fuer die BeamTrimmerJoint der
        /// Wert ManuelStatus auf PositionManuelFlags.element gesetzt.
        /// Das heisst, die u.g. globale Replacements-Objekte werden ausgeschlossen
        public override object GetRebuildElement(object sender, Torvolio.CaltaRa.Elements.TreeMutationReason reason)
        {
            // Only a Replacement mutation marks the replacement side as manual before the base
            // rebuild runs. Other reasons go straight to the base class.
            if (reason == Torvolio.CaltaRa.Elements.TreeMutationReason.Replacement)
            {
                this.SetGeometricManuelFlags(true);
            }

            return base.GetRebuildElement(sender, reason);
        }

        protected override void OnAppliedData(Torvolio.CyCore.AppliedDataEventArgs eventArgs)
        {
            // Mirrors the beam's own geometrical manual state onto the replacement's side flag,
            // either true or false. This runs before the base handles the applied data.
            if (IsManuel(ComponentManuelFlags.geometrical))
            {
                SetGeometricManuelFlags(true);
            }
            else
            {
                SetGeometricManuelFlags(false);
            }
            base.OnAppliedData(eventArgs);
        }

        /// <summary>
        /// Only modifications that share a bit with Modifications.TransformMask are accepted. Every
        /// other kind returns false.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            if (FlagSet.AnyFlagsSet(modification, Modifications.TransformMask))
                return true;

            return false;
        }

        /// <summary>
        /// The base handler runs first. Afterwards only ChildModified events whose sender is a
        /// BaseRoofWindow or BaseChimney are mapped into ManuelStatus.
        /// </summary>
        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);

            if (eventArgs.Description == BaseObjectEventDescription.ChildModified)
            {
                BaseRoofWindow brw = eventArgs.Sender as BaseRoofWindow;

                if (brw != null)
                {
                    // A BaseRoofWindow is read through a single typed lookup, so the tie-piece
                    // distinction does not apply to windows.
                    TimberReplacementProperties trProps = brw.Properties.GetTypedObject(typeof(TimberReplacementProperties)) as TimberReplacementProperties;
                    if (trProps != null)
                    {
                        OnBaseObjectNotificationRepProp(trProps);
                    }
                }

                BaseChimney bChim = eventArgs.Sender as BaseChimney;
                if (bChim != null)
                {
                    TimberReplacementProperties trProps = null;
                    // A chimney can carry several TimberReplacementProperties. The first one whose
                    // Type fits this beam is used: TiePiece for a tie-piece trimmer, otherwise
                    // Rafter. If none fits, ManuelStatus is left as it is.
                    foreach (BaseProperties prop in bChim.Properties)
                    {
                        TimberReplacementProperties trProp = prop as TimberReplacementProperties;
                        if (trProp != null)
                        {
                            if (this.IsTiePieceTrimmer)
                            {
                                if (trProp.Type == eReplacementTypes.TiePiece)
                                {
                                    trProps = trProp;
                                    break;
                                }
                            }
                            else
                            {
                                if (trProp.Type == eReplacementTypes.Rafter)
                                {
                                    trProps = trProp;
                                    break;
                                }
                            }
                        }
                    }

                    if (trProps != null)
                    {
                        OnBaseObjectNotificationRepProp(trProps);
                    }
                }
            }
        }

        /// <summary>
        /// setzt das Manuelflag entsprechend für die Seiten Oben, Unten, Links und Rechts
        /// </summary>
        /// <param name="repProp"></param>
        private void OnBaseObjectNotificationRepProp(TimberReplacementProperties repProp)
        {
            // Without a "Position" attribute the beam has no side, so nothing is changed.
            NcAttribute attrPosition = this.Bough.Attributes.Find("Position");
            if (attrPosition == null)
            {
                return;
            }

            // Only the four exact strings are handled, and any other value changes nothing. For
            // example, with Position "Lft" and GeometricManuelLft true, bit 1 of ManuelStatus is
            // set.
            if (attrPosition.mVal == "Top")
            {
                setGeometricManuelFlagsOnBeamPropertiesTop(this.BeamProperties, repProp.GeometricManuelTop);
            }
            else if (attrPosition.mVal == "Lft")
            {
                setGeometricManuelFlagsOnBeamPropertiesTop(this.BeamProperties, repProp.GeometricManuelLft);
            }
            else if (attrPosition.mVal == "Rgt")
            {
                setGeometricManuelFlagsOnBeamPropertiesTop(this.BeamProperties, repProp.GeometricManuelRgt);
            }
            else if (attrPosition.mVal == "Btm")
            {
                setGeometricManuelFlagsOnBeamPropertiesTop(this.BeamProperties, repProp.GeometricManuelBtm);
            }
        }

        /// <summary>
        /// Despite the "Top" in its name, the same helper is used for all four sides. It only
        /// touches bit 1 and keeps the other bits of ManuelStatus.
        /// </summary>
        private void setGeometricManuelFlagsOnBeamPropertiesTop(BaseNcBeamProperties beamProps, Boolean flag)
        {
            if (flag)
            {
                // Sets bit 1, for example turning a status of 4 into 5.
                beamProps.ManuelStatus |= 1;
            }
            else
            {
                // ManuelStatus is a property, so it is copied into a local for the ref call and
                // then written back. For example, 5 becomes 4.
                int tmpManuelStatus = beamProps.ManuelStatus;
                FlagSet.RemoveFlag(ref tmpManuelStatus, 1);
                beamProps.ManuelStatus = tmpManuelStatus;
            }
        }
        #endregion
        #region EigenschaftsMethoden
        /// Liefert von der Trimmer das NcAttribut "TiePieceLayer" zurueck
        /// Nur bei einer Unterkonstruktion muss dieser Schalter auf true stehen
        /// Ist der NcAttribut nicht vorhanden, wird false zurueckgegeben
        public bool IsTiePieceTrimmer
        {
            get
            {
                try
                {
                    // Only whether the attribute exists matters, not its value. Any exception
                    // during the lookup is treated as "not a tie-piece trimmer".
                    var attr = this.Bough.Attributes.Find("TiePieceLayer");
                    return attr != null;
                }
                catch (Exception)
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// gibt den Layernummer der Bauteilschicht zurueck,woraus der Trimmer ausgeschnitten werden soll.
        /// </summary>
        public int TiePieceLayerIndex
        {
            get 
            {
                try
                {
                    NcAttribute nAttr = this.Bough.Attributes.Find("TiePieceLayer");
                    if (nAttr != null)
                    {
                        // A value that int.Parse cannot read, such as a non-numeric string, lands
                        // in the catch and also yields -1. So -1 means either no attribute or an
                        // unreadable one.
                        return int.Parse(nAttr.mVal);
                    }
                    else
                    {
                        return -1;
                    }
                }
                catch
                {
                    return -1;
                }
            }
			// The setter overwrites the value of an existing attribute, otherwise it adds a new
			// one, so the attribute never appears twice. It has no try/catch, unlike the getter.
			set
			{
                NcAttribute nAttr = this.Bough.Attributes.Find("TiePieceLayer");
                if (nAttr != null)	//schon vorhanden
                {
                    nAttr.mVal = value.ToString();
                }
                else
                {
                    this.Bough.Attributes.Add(new NcAttribute("TiePieceLayer", value.ToString(), false));
                }
			}
        }
        #endregion

        #region Other Stuff
        internal void SetGeometricManuelFlags(bool val)
        {
            try
            {
                //Zuerst TimberReplacementProperties.GeometricManuel-Flags auf true setzen
                AECElement aecEleRef = GetParentReferencedElement();
                // With no resolvable referenced element the call does nothing. This happens when
                // there is no BaseRoofShape parent or no usable reference.
                if (aecEleRef != null)
                {
                    TimberReplacementProperties trProps = null;
                    // A BaseRoofWindow supplies its single TimberReplacementProperties block. For
                    // any other element, the property list is searched for a block whose Type fits
                    // this trimmer.
                    if (aecEleRef is BaseRoofWindow)
                    {
                        trProps = aecEleRef.Properties.GetTypedObject(typeof(TimberReplacementProperties)) as TimberReplacementProperties;
                    }
                    else
                    {
                        foreach (BaseProperties prop in aecEleRef.Properties)
                        {
                            TimberReplacementProperties trProp = prop as TimberReplacementProperties;
                            if (trProp != null)
                            {
                                // A tie-piece trimmer matches only TiePiece. Any other trimmer
                                // takes the first block typed Rafter, Simple or TiePiece, in the
                                // order the properties are listed. This is wider than the
                                // Rafter-only match used in the notification paths.
                                if (this.IsTiePieceTrimmer)
                                {
                                    if (trProp.Type == eReplacementTypes.TiePiece)
                                    {
                                        trProps = trProp;
                                        break;
                                    }
                                }
                                else
                                {
                                    if (trProp.Type == eReplacementTypes.Rafter)
                                    {
                                        trProps = trProp;
                                        break;
                                    }
                                    //Das ist die Weiterentwicklung bezueglich des Ausschnitten von Sparren und Zugband
                                    //, die koennen in der gleichen Schicht liegen.
                                    //z.b. DG 02, Sparrenlage aussen, Vollsparren, Zugband doppel-- gleiche Schicht
                                    //ReplacementTPKindTypes.Simple ist default wert bevor das Zugband von der Oberflaeche markiert wird.
                                    else if (trProp.Type == eReplacementTypes.Simple)
                                    {
                                        trProps = trProp;
                                        break;
                                    }
                                    //Die Trimmers koennen in gleichen Schicht liegen wie ein einfaches Sparren
                                    else if (trProp.Type == eReplacementTypes.TiePiece)
                                    {
                                        trProps = trProp;
                                        break;
                                    }
                                }
                            }
                        }
                    }

                    if (trProps != null)
                    {
                        // The Position attribute is read through BeamProperties.Bough here, while
                        // OnBaseObjectNotificationRepProp reads this.Bough. An unknown value
                        // leaves all four side flags unchanged.
                        NcAttribute attrPosition = this.BeamProperties.Bough.Attributes.Find("Position");
                        if (attrPosition != null)
                        {
                            if (attrPosition.mVal == "Top")
                            {
                                trProps.GeometricManuelTop = val;
                            }
                            else if (attrPosition.mVal == "Btm")
                            {
                                trProps.GeometricManuelBtm = val;
                            }
                            else if (attrPosition.mVal == "Lft")
                            {
                                trProps.GeometricManuelLft = val;
                            }
                            else if (attrPosition.mVal == "Rgt")
                            {
                                trProps.GeometricManuelRgt = val;
                            }
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                // Errors are logged with the stack trace only and swallowed, so callers never see
                // an exception from this method.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// A public wrapper that exposes the base HasReferenceTo check for a replacement element.
        /// </summary>
        public bool HasReferenceToReplacement(AECElement repEle)
        {
            return base.HasReferenceTo(repEle);
        }

        /// <summary>
        /// The base update runs first. Flag handling only happens when the sender is an
        /// AECNcNodeElement, and other event descriptions fall through without changes.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            try
            {
                base.UpdateModified(eventArgs);

                if (eventArgs.Sender is AECNcNodeElement)
                {
                    switch (eventArgs.Description)
                    {
                        case BaseObjectEventDescription.ChildModified:
                            BaseRoofShape owner = this.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                            if (owner != null)
                            {
                                //DA ist die Verarbeitung dynamisch.
                                //Wenn der Replacement(Fenster oder Schornstein) auf der Dachflaeche 
                                //bewegt oder geaendert wird, werden der Trimmer ,auf alle Faelle,
                                //neu berechnet.

                                //Es wird auf jedem Fenster oder Schornstein, die auf der Dachflaeche liegen
                                //ueberprueft, ob die Trimmer darauf zeigen.
                                #region DachGauben/Fenster
                                BaseObjectCollList children = owner.FindChildren(typeof(BaseRoofWindow), false);
                                // Every BaseRoofWindow found by FindChildren on the owning roof
                                // shape is checked for a reference from this trimmer. The call
                                // does not use brw directly: SetGeometricManuelFlags resolves its
                                // own target through GetParentReferencedElement.
                                if (children != null && children.Count > 0)
                                {
                                    foreach (IBaseObject bo in children)
                                    {
                                        BaseRoofWindow brw = (BaseRoofWindow)bo;
                                        if (this.HasReferenceTo(brw))
                                        {
                                            TimberReplacementProperties trProps = brw.Properties.GetTypedObject(typeof(TimberReplacementProperties)) as TimberReplacementProperties;
                                            if (trProps != null)
                                            {
                                                // This call can run once per matching window and
                                                // again for matching chimneys. Each call sets the
                                                // flag to true, so repeating it changes nothing
                                                // further.
                                                this.SetGeometricManuelFlags(true);
                                                System.Diagnostics.Trace.WriteLine("Dachfenster gefunden.");
                                            }
                                        }
                                    }
                                }
                                #endregion

                                #region Schornstein
                                BaseObjectCollList chndList = null;
                                // CollectChimneys fills the list through the ref parameter.
                                // Starting from null lets the following check treat "no list" and
                                // "empty list" the same way.
                                owner.CollectChimneys(ref chndList);
                                if (chndList != null && chndList.Count > 0)
                                {
                                    foreach (IBaseObject bo in chndList)
                                    {
                                        BaseChimney bChim = (BaseChimney)bo;
                                        if (this.HasReferenceTo(bChim))
                                        {
                                            TimberReplacementProperties trProps = null;
                                            foreach (BaseProperties prop in bChim.Properties)
                                            {
                                                TimberReplacementProperties trProp = prop as TimberReplacementProperties;
                                                if (trProp != null)
                                                {
                                                    // Same selection as in OnBaseObjectNotification:
                                                    // TiePiece for a tie-piece trimmer, otherwise only
                                                    // Rafter. A chimney with only Simple blocks
                                                    // therefore does not trigger the flag here.
                                                    if (this.IsTiePieceTrimmer)
                                                    {
                                                        if (trProp.Type == eReplacementTypes.TiePiece)
                                                        {
                                                            trProps = trProp;
                                                            break;
                                                        }
                                                    }
                                                    else
                                                    {
                                                        if (trProp.Type == eReplacementTypes.Rafter)
                                                        {
                                                            trProps = trProp;
                                                            break;
                                                        }
                                                    }
                                                }
                                            }

                                            if (trProps != null)
                                            {
                                                this.SetGeometricManuelFlags(true); //Flag auf True setzen-->Wichtig
                                                System.Diagnostics.Trace.WriteLine("Schornstein gefunden.");
                                            }
                                        }
                                    }
                                }
                                #endregion
                            }
                            break;

                        // When this event comes from an AECNcNodeElement, the flag is set to true
                        // without checking which replacement was added.
                        case BaseObjectEventDescription.AddedToObject:
                            //Wird ein neues Replacement hinzugefuegt, werden alle
                            //Trimmers in der Bau-Struktur
                            //neu berechnet.
                            SetGeometricManuelFlags(true);
                            break;
                    }
                }
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }
        #endregion

        #region Zuweisung der Beziehung zu den Replacements
        /// <summary>
        /// Um die Beziehung zu einem Replacement zuzuweisen
        /// Funktioniert nur mit Klasse AECElement, wie AECPlaneElement oder AECSolidElement
        /// </summary>
        internal void AssignReferenceToReplacement(AECElement replacement)
        {
            try
            {
                // Removing an existing reference before adding it again leaves exactly one
                // reference to the replacement, even on repeated calls.
                if(this.HasReferenceTo(replacement))
                {
                    this.RemoveReferenceTo(replacement, true);
                }
                this.AddReferenceTo(replacement);
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Um die Beziehung zu einem Replacement ueber die Properties/Blattstruktur zuzuweisen
        /// </summary>
        /// <returns></returns>
        internal AECElement GetParentReferencedElement()
        {
            try
            {
                //Zuerst die BaseRoofShape-Klasse als Eltern-Instanz holen
                BaseRoofShape owner = this.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                if (owner != null)
                {
                    // The referenced guids are tried in order, and the first one that resolves in
                    // the owner's document to an AECElement wins. If a guid does not resolve, the
                    // owner's direct children are scanned for any element this beam references,
                    // and the first hit is returned. If neither works, the loop moves on to the
                    // next guid.
                    foreach (Guid guid in this.ReferencedGuids)
                    {
                        AECElement aecEle = owner.Document.FindBaseObjectByGuid(guid) as AECElement;
                        if (aecEle != null)
                        {
                            return aecEle;
                        }
                        else
                        {
                            foreach (AECElement eleChd in owner.Children)
                            {
                                if (this.HasReferenceTo(eleChd))
                                {
                                    return eleChd;
                                }
                            }
                        }
                    }
                }
                // Reached with no owning BaseRoofShape, no referenced guids, or no match at all.
                // Callers treat null as "nothing to update".
                return null;
            }
            catch(Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }

        #endregion
        #region Other BaseNcBeams

        internal static BaseNcBeamProperties GetBaseCreationNcBeamProperties(AECElement replacement, eTrimmerLocation location)
        {
            BaseNcBeamProperties baseBeamProps = null;
            try
            {
                #region Properties von Replacement holen
                if(replacement!=null)
                {
                    switch(location)
                    {
                        case eTrimmerLocation.left://trim innen
                            Trace.WriteLine("Me TO-DO: Properties vom BaseRoofWindow lesen");
                            break;

                        case eTrimmerLocation.right://trim innen
                            Trace.WriteLine("Me TO-DO: Properties vom BaseRoofWindow lesen");
                            break;

                        case eTrimmerLocation.top://trim unten
                            Trace.WriteLine("Me TO-DO: Properties vom BaseRoofWindow lesen");
                            break;

                        case eTrimmerLocation.bottom://trim oben
                            Trace.WriteLine("Me TO-DO: Properties vom BaseRoofWindow lesen");
                            break;
                    }
                }
                #endregion
                // The result depends only on the cache below. On the first call it is looked up in
                // Application.BaseProps at index 0. If that finds nothing, new FreeTimber
                // properties for BeamTrimmerJoint are created. Later calls reuse the cached
                // instance.
                if(baseBeamProps==null)
                {
                    if (mBaseCreationNcBeamProperties == null)
                    {
                        mBaseCreationNcBeamProperties = (BaseNcBeamProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseNcBeamProperties), 0);
                        if (mBaseCreationNcBeamProperties == null)
                        {
                            mBaseCreationNcBeamProperties = new BaseNcBeamProperties(typeof(BeamTrimmerJoint), eNcBeamTypes.FreeTimber, true);
                        }
                    }
                    baseBeamProps = mBaseCreationNcBeamProperties;
                }
                return baseBeamProps;
            }
            catch(Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                // When an exception occurs, a new uncached instance is returned, so the caller
                // still gets usable properties and the cache stays unchanged.
                return new BaseNcBeamProperties(typeof(BeamTrimmerJoint), eNcBeamTypes.FreeTimber, true);
            }
        }

        #endregion

        #region Aktuelle Eigenschaften der Balken
        /// <summary>
        /// The beam's drawing type is fixed as a trimmer joint. The cross-section size and texture
        /// transform are read straight from the current BeamProperties.
        /// </summary>
        public override eBeamDrawingType BeamDrawingType
        {
            get { return eBeamDrawingType.eBeamTrimmerJoint; }
        }

        public override double CrossSectionHeight
        {
            get { return this.BeamProperties.Height; }
        }

        public override double CrossSectionWidth
        {
            get { return this.BeamProperties.Width; }
        }
        public override Transform3D TextureTransform
        {
            get { return this.BeamProperties.TextureTransform; }
        }
        #endregion
    }
}
