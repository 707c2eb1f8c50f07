using Torvolio.CyCore.Text;
using Torvolio.CyMath;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CyCore.Tests;

public class PositionedElement : BaseObject, IAutoPositionTextProvider
{
    public PositionedElement(Document doc) : base(doc) { }
    public string PosName { get; set; }
    public int PosNumber { get; set; }
}

public class TextTests
{
    /// <summary>A position text shows its parent's position name and number at the point it was put
    /// and follows a change of them; a deleted parent leaves the text as it was.</summary>
    [Fact]
    public void PositionTextTakesAndFollowsItsParentsPosition()
    {
        ProgramWindow.Run(window =>
        {
            Document doc = Docs.New(window, out _);
            var wall = new PositionedElement(doc) { PosName = "W", PosNumber = 3 };
            var props = new ChildTextPositionProperties(new TextProperties(typeof(BChildTextPosition), 1)) { ItemText = "X", ItemNumber = 9 };
            var text = new BChildTextPosition(doc, wall, null, false, props.TextProps, props, new Vector3(5, 6, 0));
            Assert.Equal("W 3", text.TextProps.Text);
            Assert.Equal(new Vector3(5, 6, 0), text.Transformation.Matrix.Origin);

            wall.PosNumber = 4;
            wall.FirePropertyChanged(new BaseObjectEventArgs(wall, BaseObjectEventDescription.Changed));
            Assert.Equal("W 4", text.TextProps.Text);
            wall.PosNumber = 5;
            wall.FirePropertyChanged(new BaseObjectEventArgs(wall, BaseObjectEventDescription.Deleted));
            Assert.Equal("W 4", text.TextProps.Text);
        });
    }
}
