/*
 * Defines a text element that belongs under a roof section, built on BChildText. The document
 * constructor passes true and the class's own type to the base, while the copy and serialization
 * constructors forward their arguments unchanged. Clone returns an unattached copy with a new
 * guid, and CloneUndo keeps the guid. GetTypeName maps three name cases to localized resource
 * strings and hands all others to the base.
 */
using System;

using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Text;
using Torvolio.CyGUI.Base;


namespace FenviVan.MelvaTix.Elements.Roof
{
    [Serializable]
    public class BRoofSectionText : BChildText
    {
        #region Constructors

        public BRoofSectionText(Document doc, BaseObject parentObject, IView view, TextProperties properties)
          : base(doc, parentObject, view, properties, true, typeof(BRoofSectionText))
        {
        }

        public BRoofSectionText(BRoofSectionText source)
          : base(source)
        {
        }

        protected BRoofSectionText(SerializationInfo a, StreamingContext b)
          : base(a, b)
        {
        }

        #endregion

        #region BaseObject Members

        public override object Clone()
        {
            var newObj = new BRoofSectionText(this);
            // A new guid and a null Parent make the copy a separate object that is not yet
            // attached anywhere.
            newObj.objectGuid = Guid.NewGuid();
            newObj.Parent = null;
            return newObj;
        }

        public override object CloneUndo()
        {
            // The copy keeps the source's guid, so an undo snapshot still refers to the same
            // object.
            return new BRoofSectionText(this);
        }

        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case TypeNameCase.singular:
                    return ResourceHelper.GetString("strRoofSectionTextSingular");
                case TypeNameCase.plural:
                    return ResourceHelper.GetString("strRoofSectionTextPlural");
                case TypeNameCase.genitiv:
                    return ResourceHelper.GetString("strRoofSectionTextGenitive");
                default:
                    return base.GetTypeName(nameCase);
            }
        }

        #endregion
    }
}
