/*
 * Keeps the extra elements of doors, windows and window constructions out of the top view and
 * shows them in every other view type. When their visibility changes, the opening's representation
 * is removed from the view manager and inserted again so the view rebuilds it. Objects that are
 * not openings are ignored.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using System;

namespace Torvolio.CaltaRa.Elements.Openings
{
    public class AdditionalElementVisibilityHelper : VisibilityHelperObject
    {
        public override int SubTypesCount
        {
            get
            {
                // The three subtypes match Flags[0], Flags[1] and Flags[2], which
                // AdditionalElementsProperties.IsElementVisible reads for porch or support, lintel
                // and all other shutter types.
                return 3;
            }
        }

        public override TypeList GetParentTypes()
        {
            TypeList parentTypes = new TypeList();
            parentTypes.Add(typeof(BaseDoor));
            parentTypes.Add(typeof(BaseWindow));
            parentTypes.Add(typeof(BaseWindowConstruction));
            return parentTypes;
        }

        public override bool VisibleInTopView()
        {
            return false;
        }

        protected override void ChangeVisibility(ViewMan viewMan, BaseObject baseObject, bool visible)
        {
            BaseOpening opening = baseObject as BaseOpening;
            if (opening == null)
                return;

            // We have to remove opening 2Dreptype first to destroy shutter obj rep
            opening.RemoveRepresentation(viewMan, true);

            viewMan.InsertRepresentation(opening);
        }

        public override bool IsVisible(Type viewManType)
        {
            if (viewManType == typeof(ViewManTopView))
                return false;
            return true;
        }
    }
}
