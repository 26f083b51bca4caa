/*
 * Tests for the offer tree of project, title, chapter, paragraph and items. Each test builds a
 * small tree with AddChild, InsertChild, ReplaceChildAtIndex and RemoveChild, then checks the
 * order of Children and the Parent links. The tests cover five rules: a child of the wrong type is
 * refused, a refused call leaves the children unchanged, a group refuses a child with its own part
 * number or with children of its own, an emptied group drops out of its parent, and removing a
 * point list also removes the items bound to it.
 */
using BmsExportModels;
using BmsExportModels.Enums;

namespace BmsExportModels.Tests;

public class BmsTreeTests
{
    /// <summary>
    /// Gives each test a fresh root; no assertion below reads these argument values.
    /// </summary>
    internal static BmsProject NewProject() =>
        new("owner", "OFF-1", BmsOfferType.Budget, "subject", BmsPriceMode.Net, BmsContractType.Privato, BmsSalesProcess.Consultative);

    [Fact]
    public void BuildsTheOfferTreeLevelByLevel()
    {
        var project = NewProject();
        var title = new BmsTitle { Description = "T" };
        var chapter = new BmsChapter { Description = "C" };
        var paragraph = new BmsParagraph { Description = "P" };
        var first = new BmsItem("A1");
        var second = new BmsItem("B2");
        var points = new BmsUserPointList { Description = "points" };
        project.AddChild(title);
        title.AddChild(chapter);
        chapter.AddChild(paragraph);
        paragraph.AddChild(first);
        // Inserting at index 0 puts second ahead of first, so the order becomes second, first,
        // points.
        paragraph.InsertChild(0, second);
        paragraph.AddChild(points);

        Assert.Equal(new BmsExportModels.Tree.IOfferItem[] { second, first, points }, paragraph.Children.ToArray());
        // Four Parent steps climb from item to paragraph, chapter, title and project, so each
        // AddChild sets the child's parent link.
        Assert.Same(project, first.Parent!.Parent!.Parent!.Parent);

        var third = new BmsItem("C3");
        // Only index 1 changes: first is swapped for third, and first loses its parent.
        paragraph.ReplaceChildAtIndex(1, third);
        Assert.Equal(new BmsExportModels.Tree.IOfferItem[] { second, third, points }, paragraph.Children.ToArray());
        Assert.Null(first.Parent);

        paragraph.RemoveChild(second);
        Assert.Equal(2, paragraph.Children.Count);
        Assert.Null(second.Parent);
    }

    [Fact]
    public void RefusesAChildOfTheWrongType()
    {
        var project = NewProject();
        // A chapter added straight to the project is refused, and so is an item inserted into a
        // chapter.
        Assert.Throws<ArgumentException>(() => project.AddChild(new BmsChapter()));
        Assert.Throws<ArgumentException>(() => new BmsChapter().InsertChild(0, new BmsItem("X")));
        var paragraph = new BmsParagraph();
        paragraph.AddChild(new BmsItem("X"));
        Assert.Throws<ArgumentException>(() => paragraph.ReplaceChildAtIndex(0, new BmsTitle()));
        // The refused replace left the one item in place.
        Assert.Single(paragraph.Children);
    }

    [Fact]
    public void GroupRefusesItsOwnPartNumberAndNesting()
    {
        var paragraph = new BmsParagraph();
        var group = new BmsItem("G1");
        paragraph.AddChild(group);
        // The sub item's part number G1 equals the group's own, so it is refused.
        Assert.Throws<ArgumentException>(() => group.AddChild(new BmsItem("G1")));

        var sub = new BmsItem("S1");
        group.AddChild(sub);
        // Adding a child turns G1 into a multi item and its child into a sub item. A sub item then
        // takes no children, and a group that already holds children cannot go into another group.
        Assert.True(group.IsMultiItem);
        Assert.True(sub.IsSubItem);
        Assert.Throws<ArgumentException>(() => sub.AddChild(new BmsItem("Z")));

        var otherGroup = new BmsItem("G2");
        otherGroup.AddChild(new BmsItem("Y"));
        Assert.Throws<ArgumentException>(() => group.AddChild(otherGroup));
    }

    [Fact]
    public void EmptiedGroupRemovesItself()
    {
        var paragraph = new BmsParagraph();
        var group = new BmsItem("G1");
        var sub = new BmsItem("S1");
        paragraph.AddChild(group);
        group.AddChild(sub);

        // Removing the last sub item also takes the empty group out of the paragraph.
        group.RemoveChild(sub);

        Assert.Empty(paragraph.Children);
        Assert.Null(group.Parent);
    }

    [Fact]
    public void RemovingAPointListRemovesItsItems()
    {
        var paragraph = new BmsParagraph();
        var points = new BmsUserPointList();
        // other is given the same Id as points, yet the assertion below shows the two Ids differ
        // once both are added, so a duplicate Id is not kept.
        var other = new BmsUserPointList { Id = points.Id };
        paragraph.AddChild(points);
        paragraph.AddChild(other);
        Assert.NotEqual(points.Id, other.Id);

        var bound = new BmsItem("B") { PointListOwnerId = points.Id };
        var free = new BmsItem("F");
        paragraph.AddChild(bound);
        paragraph.AddChild(free);

        // bound names points as its owner, so it goes with points; free and other stay in their
        // order.
        paragraph.RemoveChild(points);

        Assert.Equal(new BmsExportModels.Tree.IOfferItem[] { other, free }, paragraph.Children.ToArray());
    }
}
