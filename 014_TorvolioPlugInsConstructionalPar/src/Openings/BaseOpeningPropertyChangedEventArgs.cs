using System;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    /// <summary>
    /// Sent with a change of an opening's properties that changes its heights: the opening pages
    /// add the differences to their opening height and element height fields.
    /// </summary>
    public class BaseOpeningPropertyChangedEventArgs : EventArgs
    {
        public BaseOpeningPropertyChangedEventArgs(double heightDifference, double elementHeightDifference)
        {
            HeightDifference = heightDifference;
            ElementHeightDifference = elementHeightDifference;
        }

        public double HeightDifference { get; private set; }

        public double ElementHeightDifference { get; private set; }
    }
}
