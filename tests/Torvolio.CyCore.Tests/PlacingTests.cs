using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Groups;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;

namespace Torvolio.CyCore.Tests;

static class Docs
{
    /// <summary>A new document of the window (File/New) drawn in a plan view (Window > New 2D view): its
    /// active foil.</summary>
    public static Document New(MDIParent window, out BFoil foil)
    {
        ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
        window.InvokeToolClickEvent("New2DView");
        foil = Application.ActiveFoil;
        return Application.ActiveDocument;
    }

    public static BaseLine Line(Document doc, double x, double y) =>
        new BaseLine(doc, false, new Vector3(x, y, 0), new Vector3(x + 2, y + 1, 0), new Line2DProperties(typeof(BaseLine)));
}

/// <summary>Objects placed into a document: a placed object group file, pasted copies.</summary>
public class PlacingTests
{
    /// <summary>A written group is placed by its saved origin at the point given to the placing tool as free objects
    /// under one undo entry; a file of another kind places nothing.</summary>
    [Fact]
    public void GroupFileIsPlacedAtThePointUnderOneUndo()
    {
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".cyo");
        try
        {
            ProgramWindow.Run(window =>
            {
                Document doc = Docs.New(window, out BFoil foil);
                var group = new PersistentObjectGroup(new List<IGroupableBaseObject> { Docs.Line(doc, 10, 0) }, Matrix4.Translation(10, 0, 0), null);
                Assert.True(new ObjectGroupWriter().Write(group, file));
                var tool = new ToolPlaceObjectGroup(doc, foil);
                tool.Initialize(file);
                doc.ToolStack.Push(tool, true);
                Assert.Equal(Tool.Result.GoOn, ProgramWindow.Point(0, 5));
                BaseLine placed = foil.BaseObjectList.OfType<BaseLine>().Single();
                Assert.Equal(new Vector3(0, 5, 0), placed.StartPoint);
                Assert.Equal(new Vector3(2, 6, 0), placed.EndPoint);
                Assert.False(placed.IsGroupObject);
                window.InvokeToolClickEvent("Undo");
                Assert.Empty(foil.BaseObjectList.OfType<BaseLine>());

                File.WriteAllText(file, "no group");
                Assert.Equal(Tool.Result.Abort, ProgramWindow.Point(0, 5));
            });
        }
        finally
        {
            File.Delete(file);
        }
    }

    /// <summary>Edit > Copy and Paste in a plan view insert a new copy of the selected line into the view's foil
    /// under one undo entry, select it and start the move at the copy's origin; Copy with reference point starts
    /// it from a point still to be given.</summary>
    [Theory]
    [InlineData("Paste")]
    [InlineData("CopySelectionPoint")]
    public void PasteInsertsSelectedCopyAndStartsTheMove(string command)
    {
        ProgramWindow.Run(window =>
        {
            Document doc = Docs.New(window, out BFoil foil);
            BaseLine line = Docs.Line(doc, 1, 1);
            doc.Insert(line, foil);
            doc.SelectObjects(new SelectionList { new Selection(line, 0.0) }, true);
            window.InvokeToolClickEvent("Copy");
            window.InvokeToolClickEvent(command);
            var copy = (BaseLine)Assert.Single(doc.SelectedObjects.Cast<object>());
            Assert.NotSame(line, copy);
            Assert.Equal(line.EndPoint, copy.EndPoint);
            Assert.Equal(2, foil.BaseObjectList.OfType<BaseLine>().Count());
            Assert.Equal(command == "CopySelectionPoint", Assert.IsType<ToolMove>(doc.ToolStack.Peek()).StartPoint == null);
            doc.ToolStack.AbortAllTools();
            window.InvokeToolClickEvent("Undo");
            Assert.Same(line, Assert.Single(foil.BaseObjectList.OfType<BaseLine>()));
        });
    }
}
