using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Groups;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Xunit;

namespace Torvolio.CyCore.Tests;

static class Docs
{
    /// <summary>A document as the window opens it: working foil, undo on, a drawing foil.</summary>
    public static Document New(out BFoil foil)
    {
        MainWindow.Set();
        Document doc = new Document();
        Application.DocList.Add(doc);
        doc.AddFoil(new BFoilInternal(doc, "Work", new WorkingPlane("Work")), true);
        doc.DocUndoManager.Activate();
        doc.AddFoil(foil = new BFoil(doc, "Foil", new WorkingPlane("Foil")), true);
        return doc;
    }

    public static BaseLine Line(Document doc, double x, double y) =>
        new BaseLine(doc, false, new Vector3(x, y, 0), new Vector3(x + 2, y + 1, 0), new Line2DProperties(typeof(BaseLine)));
}

/// <summary>Objects placed into a document: a placed object group file, pasted copies.</summary>
public class PlacingTests
{
    /// <summary>A written group is placed by its saved origin at the point as free objects under one
    /// undo entry; a file of another kind places nothing.</summary>
    [Fact]
    public void GroupFileIsPlacedAtThePointUnderOneUndo()
    {
        Document doc = Docs.New(out BFoil foil);
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".cyo");
        try
        {
            var group = new PersistentObjectGroup(new List<IGroupableBaseObject> { Docs.Line(doc, 10, 0) }, Matrix4.Translation(10, 0, 0), null);
            Assert.True(new ObjectGroupWriter().Write(group, file));
            var tool = new ToolPlaceObjectGroup(doc, foil);
            tool.Initialize(file);
            tool.CurrentTransferPoint = new Vector3(0, 5, 0);
            Assert.Equal(Tool.Result.GoOn, tool.TransferPoint());
            BaseLine placed = foil.BaseObjectList.OfType<BaseLine>().Single();
            Assert.Equal(new Vector3(0, 5, 0), placed.StartPoint);
            Assert.Equal(new Vector3(2, 6, 0), placed.EndPoint);
            Assert.False(placed.IsGroupObject);
            doc.DocUndoManager.Undo();
            Assert.Empty(foil.BaseObjectList);

            File.WriteAllText(file, "no group");
            Assert.Equal(Tool.Result.Abort, tool.TransferPoint());
        }
        finally
        {
            File.Delete(file);
        }
    }

    /// <summary>Paste inserts a new copy of the copied line into the view's foil under one undo entry,
    /// selects it and starts the move: at the copy's origin, or from a reference point.</summary>
    [Theory]
    [InlineData(false)]
    [InlineData(true)]
    public void PasteInsertsSelectedCopyAndStartsTheMove(bool withReferencePoint)
    {
        Document doc = Docs.New(out BFoil foil);
        BaseLine line = Docs.Line(doc, 1, 1);
        doc.Insert(line, foil);
        doc.SelectObjects(new SelectionList { new Selection(line, 0.0) }, true);
        doc.CopySelection();
        using (var control = new View2DControl { Document = doc })
        {
            IView view = control.ViewMap.View;
            view.ActiveFoil = foil;
            doc.Paste(view, withReferencePoint);
            var copy = (BaseLine)Assert.Single(doc.SelectedObjects.Cast<object>());
            Assert.NotSame(line, copy);
            Assert.Equal(line.EndPoint, copy.EndPoint);
            Assert.Equal(2, foil.BaseObjectList.Count);
            Assert.Equal(withReferencePoint, Assert.IsType<ToolMove>(doc.ToolStack.Peek()).StartPoint == null);
            doc.DocUndoManager.Undo();
            Assert.Same(line, Assert.Single(foil.BaseObjectList.Cast<object>()));
        }
    }
}
