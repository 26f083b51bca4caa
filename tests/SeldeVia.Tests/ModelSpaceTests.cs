/*
 * Exercises model space, selection sets and layers on the sample sheet. It covers filtering by
 * type, attribute presence and layer, window selection, layer lookup and state, and edits such as
 * moving, exploding, arraying and tagging with extended data. Two tests read the shared database
 * through the drawing library directly to check what was stored.
 */
using Teigha.DatabaseServices;

namespace SeldeVia.Tests;

public class ModelSpaceTests : DrawingTest
{
    /// <summary>
    /// Sorting the names makes the assertions independent of the order in which Select adds blocks.
    /// Items are read one-based, from 1 to Count.
    /// </summary>
    private static string[] BlockNames(SelectionSet ss) =>
        Enumerable.Range(1, ss.Count).Select(i => new BlockInsert(ss.Item(i)).Name).OrderBy(n => n).ToArray();

    [Fact]
    public void SelectsBlocksByTypeAttributesAndLayerFilters()
    {
        Document doc = OpenSheet();
        InsertMotor(doc, 200, 100);
        SelectionSet ss = doc.SelectionSets.Add("ElettraCADAllBlocks");

        // Code 0 picks the entity type and code 66 picks whether attributes follow. With 1, the
        // title block and MOTOR match, since both carry attributes; with 0 only FRAME matches.
        ss.Select(SelectionSetType.vicSelectionSetAll, null, null, new[] { 0, 66 }, new object[] { "INSERT", 1 });
        Assert.Equal(new[] { "ATT_TAV", "MOTOR" }, BlockNames(ss));
        // Clear is needed between selections because each Select adds to what the set already
        // holds.
        ss.Clear();
        ss.Select(SelectionSetType.vicSelectionSetAll, null, null, new[] { 0, 66 }, new object[] { "INSERT", 0 });
        Assert.Equal(new[] { "FRAME" }, BlockNames(ss));
        ss.Clear();
        // Code 8 filters by layer. TESTI holds only the "Hidden" text, so a single TEXT comes
        // back.
        ss.Select(SelectionSetType.vicSelectionSetAll, null, null, new[] { 8 }, new object[] { "TESTI" });
        Assert.Equal("TEXT", Assert.Single(Enumerable.Range(1, ss.Count).Select(i => ss.Item(i).EntityName)));
    }

    [Fact]
    public void SelectsInsideOrCrossingAWindowAndAppendsUntilCleared()
    {
        Document doc = OpenSheet();
        SelectionSet ss = doc.SelectionSets.Add("clSheetsManager");

        // Corners may come in either order. The texts at (50, 50) and (60, 60) both lie inside,
        // and the one on frozen TESTI is selected too, which gives 2.
        ss.Select(SelectionSetType.vicSelectionSetInsideWindow, P(70, 70), P(40, 40));
        Assert.Equal(2, ss.Count);
        Assert.Equal("TEXT", ss.Item(1).EntityName);
        // The title block's box, (0,0) to (400,15), has one corner in this window: it crosses it.
        ss.Select(SelectionSetType.vicSelectionSetCrossingWindow, P(350, -10), P(450, 20));
        Assert.Equal(3, ss.Count);
        Assert.Equal("ATT_TAV", new BlockInsert(ss.Item(3)).Name);
        ss.Clear();
        ss.Select(SelectionSetType.vicSelectionSetInsideWindow, P(350, -10), P(450, 20));
        Assert.Equal(0, ss.Count);
    }

    [Fact]
    public void RejectsFilterCodesAndDataItCannotMatch()
    {
        SelectionSet ss = OpenSheet().SelectionSets.Add("test");

        // A filter on code 62 and a type filter asking for TEXT each throw a plain Exception
        // rather than selecting nothing.
        Assert.Throws<Exception>(() => ss.Select(SelectionSetType.vicSelectionSetAll, null, null, new[] { 62 }, new object[] { 1 }));
        Assert.Throws<Exception>(() => ss.Select(SelectionSetType.vicSelectionSetAll, null, null, new[] { 0 }, new object[] { "TEXT" }));
    }

    [Fact]
    public void LayersAreFoundByNameAndOneBasedIndexAndAddedOnce()
    {
        Layers layers = OpenSheet().Layers;

        Assert.Equal(4, layers.Count);
        Assert.Equal("CARTIGLIO", layers.Item(2).Name);
        // An index past Count or an unknown name gives an invalid layer instead of throwing.
        Assert.False(layers.Item(5).IsValid());
        Assert.False(layers.Item("Sheet-0").IsValid());
        Assert.True(layers.Add("Sheet-0").IsValid());
        // Adding "sheet-0" after "Sheet-0" returns a valid layer but adds no new one, as the list
        // below shows.
        Assert.True(layers.Add("sheet-0").IsValid());
        Assert.Equal(new List<string> { "0", "CARTIGLIO", "TESTI", "UNUSED", "Sheet-0" }, layers.GetList());
    }

    [Fact]
    public void FreezeAndLayerOnAreStoredInTheDrawing()
    {
        Document doc = OpenSheet();
        Layer testi = doc.Layers.Item("TESTI");
        Assert.True(testi.Freeze);
        testi.Freeze = false;
        doc.Layers.Item("UNUSED").LayerOn = false;
        doc.Close(true);

        // Close(true) writes a turned-off layer as an OFF flag on its LAYER line.
        Assert.Contains("LAYER UNUSED OFF", File.ReadAllLines(Path.Combine(Dir, "sheet.dwg")));
        Document again = App.Documents.Open(Path.Combine(Dir, "sheet.dwg"));
        Assert.False(again.Layers.Item("TESTI").Freeze);
        Assert.True(again.Layers.Item("UNUSED").IsValid());
    }

    [Fact]
    public void AddLineReturnsTheStoredLineOnTheActiveLayer()
    {
        Document doc = OpenSheet();
        doc.ActiveLayer = doc.Layers.Item("UNUSED");
        Line line = doc.ModelSpace.AddLine(P(0, 0), P(10, 10));

        Assert.Equal("UNUSED", line.Layer);
        line.Layer = "CARTIGLIO";
        // The last model space item shows the layer change made through the returned Line, so that
        // object is the stored entity. Changing it leaves ActiveLayer as it was.
        Entity last = doc.ModelSpace.Item(doc.ModelSpace.Count);
        Assert.Equal(("LINE", "CARTIGLIO"), (last.EntityName, last.Layer));
        Assert.Equal("UNUSED", doc.ActiveLayer.Name);
    }

    [Fact]
    public void DeletesTheEntitiesOnFrozenLayersAndReadsTextPositions()
    {
        Document doc = OpenSheet();
        // As 007 removes frozen entities before plotting: collect first, then delete.
        foreach (Entity e in Items(doc).Where(e => doc.Layers.Item(e.Layer).Freeze).ToList())
            e.Delete();

        // Of the five model space entities, only the "Hidden" text is on frozen TESTI.
        Assert.Equal(4, doc.ModelSpace.Count);
        Text text = new Text(Assert.Single(Items(doc), e => e.EntityName == "TEXT"));
        Assert.Equal((50.0, 50.0), (text.InsertionPoint.x, text.InsertionPoint.y));
    }

    [Fact]
    public void MoveCarriesABlockWithItsAttributesAndTheBoundingBoxFollows()
    {
        Document doc = OpenSheet();
        BlockInsert motor = InsertMotor(doc, 200, 100);
        Point min = null, max = null;
        motor.GetBoundingBox(ref min, ref max);
        // The invisible attribute (at y 90) is not part of the box.
        Assert.Equal((200.0, 95.0, 210.0, 110.0), (min.x, min.y, max.x, max.y));

        // Moving from the box corner (200, 95) to the origin shifts everything by (-200, -95). The
        // insertion point goes to (0, 5), and the attribute, which moves with the block, goes to
        // (0, 0).
        motor.Move(min, P(0, 0));
        Assert.Equal((0.0, 5.0), (motor.InsertionPoint.x, motor.InsertionPoint.y));
        motor.GetAttributes().Items(1).GetBoundingBox(ref min, ref max);
        Assert.Equal((0.0, 0.0), (min.x, min.y));
    }

    [Fact]
    public void ExplodeLeavesTheDrawingsEntitiesWithNestedAttributesInModelSpace()
    {
        // As 007 joins drawings: each is inserted as a block, exploded, and the reference deleted.
        Document doc = App.Documents.Open(WriteFile("union.dwg", "DRAWING AC1032"));
        BlockInsert sub = doc.ModelSpace.InsertBlock(P(2250, 0), WriteFile("sheet_001__block.dwg", Sheet), 1.0, 1.0, 1.0, 0.0);
        sub.Explode();
        ((Entity)sub).Delete();

        // Explode leaves the sheet's five entities and the reference is deleted. The title block
        // keeps its attribute value and is offset by the insertion point to (2250, 0), and TESTI
        // arrives frozen.
        Assert.Equal(5, doc.ModelSpace.Count);
        BlockInsert title = Assert.Single(Inserts(doc, "ATT_TAV"));
        Assert.Equal((2250.0, 0.0), (title.InsertionPoint.x, title.InsertionPoint.y));
        Assert.Equal("1", title.GetAttributes().Items(1).TextString);
        Assert.True(doc.Layers.Item("TESTI").Freeze);
    }

    [Fact]
    public void ArrayRectangularCopiesTheBlockWithItsAttributeValues()
    {
        Document doc = OpenSheet();
        BlockInsert motor = InsertMotor(doc, 0, 0);
        motor.GetAttributes().Items(1).TextString = "Q1";
        // Two rows spaced -330 apart and three columns spaced 450 apart, on one level, give six
        // inserts counting the original: x at 0, 450 and 900, and y at 0 and -330. Sorting the
        // tuples removes any dependence on the order of the copies.
        motor.ArrayRectangular(2, 3, 1, -330, 450, 2);

        List<BlockInsert> copies = Inserts(doc, "MOTOR");
        Assert.Equal(new[] { (0.0, -330.0), (0.0, 0.0), (450.0, -330.0), (450.0, 0.0), (900.0, -330.0), (900.0, 0.0) },
            copies.Select(b => (b.InsertionPoint.x, b.InsertionPoint.y)).OrderBy(p => p).ToArray());
        Assert.All(copies, b => Assert.Equal(new[] { "Q1", "0" }, new[] { b.GetAttributes().Items(1).TextString, b.GetAttributes().Items(2).TextString }));
    }

    [Fact]
    public void SetXDataStoresTheCellNumberAndCornerUnderItsApplication()
    {
        Document doc = OpenSheet();
        // As 004 tags each entity of a sheet cell: application, cell number, lower left corner.
        Items(doc)[1].SetXData(new[] { 1001, 1071, 1010 }, new object[] { "EleCAE_ZALLANEX", 3, P(-5, 1645) }, "EleCAE_ZALLANEX");
        doc.Close(true);

        Document again = App.Documents.Open(Path.Combine(Dir, "sheet.dwg"));
        TypedValue[] xdata = ((Teigha.DatabaseServices.Entity)Items(again)[1].ObjectId.GetObject(OpenMode.ForRead)).XData.AsArray();
        // The point comes back as a 3D point with z 0, and the type codes come back as shorts.
        Assert.Equal(new object[] { "EleCAE_ZALLANEX", 3, new Teigha.Geometry.Point3d(-5, 1645, 0) }, xdata.Select(v => v.Value));
        Assert.Equal(new short[] { 1001, 1071, 1010 }, xdata.Select(v => v.TypeCode));
    }

    [Fact]
    public void ZoomExtentsFitsTheActiveViewToModelSpace()
    {
        // Extents run from (0, 0) to (800, 700), because FRAME's 100-unit line inserted at (700,
        // 700) reaches x 800. That gives a centre of (400, 350), a width of 800 and a height of
        // 700.
        OpenSheet().ActiveViewport.ZoomExtents();

        ViewportTableRecord view = (ViewportTableRecord)odaOBJ.Instance.Database.CurrentViewportTableRecordId.GetObject(OpenMode.ForRead);
        Assert.Equal((400.0, 350.0, 800.0, 700.0), (view.CenterPoint.X, view.CenterPoint.Y, view.Width, view.Height));
    }
}
