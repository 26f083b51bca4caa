/*
 * Each test builds a project whose tree holds a QGBT board with a UPS child and a screen note,
 * then moves boards in and out of groups. prj.PlnGroups holds the groups, the list of groupable
 * boards in no group and the several-types flag. The tests read that list and flag after each
 * change and after a serialization round trip.
 */
using System.Collections.ObjectModel;
using System.Runtime.Serialization;

namespace dalviVo.Tests;

/// <summary>
/// Groups of boards in a project: which boards may be grouped, the ungrouped list and the
/// several-types flags that follow each change.
/// </summary>
public class PlantGroupTests
{
    /// <summary>
    /// xUnit makes a new instance per test, so no test sees another's groups.
    /// </summary>
    TElPrjData prj = new() { plnTree = new ObservableCollection<TElPlnData>() };
    TElPlnData main, ups, note;

    public PlantGroupTests()
    {
        main = new TElPlnData { name = "QGBT", prjData = prj };
        ups = new TElPlnData { name = "UPS", prjData = prj, parent = main, type = PlantType.PAN_UPS };
        note = new TElPlnData { name = "note", prjData = prj, type = PlantType.PNO_SCREENNOTE };
        main.children.Add(ups);
        prj.plnTree.Add(main);
        prj.plnTree.Add(note);
    }

    [Fact]
    public void BoardsMoveBetweenAGroupAndTheUngroupedList()
    {
        TElPlantGroups groups = prj.PlnGroups;
        var group = new TElPlantGroup("Floor 1");
        groups.Groups.Add(group);
        Assert.Same(groups, group.Root);
        groups.UpdatePlantNotInAGroup();
        // Notes never join a group.
        Assert.Equal(new[] { main, ups }, groups.PlantsNotInAGroup);

        // ups stays ungrouped although its parent joins the group.
        group.AddPlant(main);
        Assert.Equal(new[] { ups }, groups.PlantsNotInAGroup);
        // main was given no type and counts as PAN_PRISMASET.
        Assert.True(group.TestContainJustPlanType(PlantType.PAN_PRISMASET));
        Assert.False(groups.GroupsWithSeveralPlantsTypes);
        group.AddPlant(ups);
        // The UPS board mixes two types, which raises both the group's flag and the project-wide
        // one.
        Assert.True(group.ContainsSeveralPlantsTypes);
        Assert.True(groups.GroupsWithSeveralPlantsTypes);
        Assert.Same(group, groups.GetGroupForPlant(ups));
        // Unlike PlantsNotInAGroup, GetAllPlantNotInAGroup includes the note.
        Assert.Equal(new[] { note }, groups.GetAllPlantNotInAGroup());

        // The second move up finds ups already first and leaves the order alone.
        group.MovePlant(ups, TElPlantGroup.Direction.Up);
        group.MovePlant(ups, TElPlantGroup.Direction.Up);
        Assert.Equal(new[] { ups, main }, group.Plants);
        group.MovePlant(ups, TElPlantGroup.Direction.Down);
        Assert.Equal(new[] { main, ups }, group.Plants);

        // Removing a board from the project's groups removes its children too.
        groups.RemovePlant(main);
        Assert.Empty(group.Plants);
        Assert.Equal(new[] { main, ups }, groups.PlantsNotInAGroup);
        Assert.Null(groups.GetGroupForPlant(ups));
        // With the group empty the several-types flag clears.
        Assert.False(groups.GroupsWithSeveralPlantsTypes);
    }

    [Fact]
    public void RemovedGroupGivesBackItsBoards()
    {
        TElPlantGroups groups = prj.PlnGroups;
        var group = new TElPlantGroup("Floor 1");
        groups.Groups.Add(group);
        groups.UpdatePlantNotInAGroup();
        group.AddPlant(main);
        group.AddPlant(ups);
        groups.Groups.Remove(group);
        // The list is sorted with QGBT first before comparing.
        Assert.Equal(new[] { main, ups }, groups.PlantsNotInAGroup.OrderBy(p => p.name != "QGBT"));
        Assert.False(groups.GroupsWithSeveralPlantsTypes);
    }

    [Fact]
    public void UpdateAllAfterLoadingDropsBoardsThatCannotBeGrouped()
    {
        var group = new TElPlantGroup("Floor 1");
        prj.PlnGroups.Groups.Add(group);
        group.AddPlant(main);
        // The note goes into the group before saving, for UpdateAll to drop after loading.
        group.AddPlant(note);
        var serializer = new DataContractSerializer(typeof(TElPrjData));
        var stream = new MemoryStream();
        serializer.WriteObject(stream, prj);
        stream.Position = 0;
        var back = (TElPrjData)serializer.ReadObject(stream);

        TElPlantGroups groups = back.PlnGroups;
        // After FixHandler and UpdateAll, the loaded group's Root is the loaded groups object.
        groups.FixHandler();
        groups.UpdateAll();
        TElPlantGroup loaded = groups.Groups.Single();
        Assert.Same(groups, loaded.Root);
        Assert.Equal(new[] { "QGBT" }, loaded.Plants.Select(p => p.name));
        // UPS was never grouped, and the note is not listed.
        Assert.Equal(new[] { "UPS" }, groups.PlantsNotInAGroup.Select(p => p.name));
        Assert.False(groups.GroupsWithSeveralPlantsTypes);
    }
}
