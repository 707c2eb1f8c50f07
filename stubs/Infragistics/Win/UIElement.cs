// Stand-in for Infragistics.Win.UIElement: the on-screen piece of a control found at a point, with its parent chain.
using System;
using System.Drawing;

namespace Infragistics.Win
{
    public class UIElement
    {
        public UIElement(UIElement parent, Rectangle rect, object context) { Parent = parent; Rect = rect; Context = context; }

        public UIElement Parent { get; }
        public Rectangle Rect { get; }
        public object Context { get; }

        /// <summary>The innermost element at <paramref name="point"/> (control coordinates), or null.</summary>
        public virtual UIElement ElementFromPoint(Point point)
        {
            return Rect.Contains(point) ? this : null;
        }

        /// <summary>This element or the nearest parent of type <paramref name="type"/>, or null.</summary>
        public UIElement GetAncestor(Type type)
        {
            for (UIElement element = this; element != null; element = element.Parent)
                if (type.IsInstanceOfType(element)) return element;
            return null;
        }
    }

    public class TextOrientationInfo
    {
        private readonly int degrees;
        private readonly TextFlowDirection flowDirection;

        public TextOrientationInfo(int degrees, TextFlowDirection flowDirection) { this.degrees = degrees; this.flowDirection = flowDirection; }
    }
}
