/*
 * Defines a text label that belongs to a stair element. It takes its type names from resources,
 * never offers snap options, and removes itself from the document when its parent reports
 * deletion. Clone gives a detached copy with a new GUID, while CloneUndo keeps whatever the copy
 * constructor carries over.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Text;


namespace Torvolio.CaltaRa.Elements.Stair
{
    [Serializable()]
    public class BStairText : BChildText
    {


        /// <summary>
        /// Every instance built here passes true, its own type and 0 to the BChildText constructor.
        /// </summary>
        public BStairText(Document doc,
                          BaseObject parentObject,
                          IView view,
                          TextProperties properties)
            : base(doc, parentObject, view, properties, true, typeof(BStairText), 0)
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source">The source object.</param>
        public BStairText(BStairText source)
            : base(source)
        {
        }

        protected BStairText(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <inheritdoc />
        /// <remarks>
        /// Erzeugt eine Kopie mit neuer GUID und ohne Parent.
        /// </remarks>
        public override object Clone()
        {
            BStairText newText = new BStairText(this);
            // A fresh GUID keeps the clone from sharing identity with the source, and clearing
            // Parent leaves it unattached until a caller sets one.
            newText.objectGuid = Guid.NewGuid();
            newText.Parent = null;
            return newText;
        }

        /// <inheritdoc />
        public override object CloneUndo()
        {
            // This skips the GUID and parent reset that Clone does, for the undo copy.
            return new BStairText(this);
        }

        /// <summary>
        /// The label leaves the plan with its deleted stair, in the deletion's undo entry, so Undo puts both back.
        /// </summary>
        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);
            // The base handler runs first. Removal happens only when the sender is this label's
            // own parent, the event is a deletion and Foil is set; any other notification leaves
            // the label in place.
            if (eventArgs.Sender == this.Parent && eventArgs.Description == BaseObjectEventDescription.Deleted && this.Foil != null)
            {
                this.Document.Remove(this, Document.UndoMode.CreateItem);
            }
        }

        /// <inheritdoc />
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                // Any case other than the three below falls back to the base type name.
                default:
                    return base.GetTypeName(nameCase);
                case TypeNameCase.Singular:
                    return ResourceHelper.GetString(("strStairTextSingular"));
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString(("strStairTextPlural"));
                case TypeNameCase.Genitive:
                    return ResourceHelper.GetString(("strStairTextGenitive"));
            }
        }

        public SnapOptions SnapOptions
        {
            // Always None, whatever the label's state.
            get { return SnapOptions.None; }
        }
    }
}
