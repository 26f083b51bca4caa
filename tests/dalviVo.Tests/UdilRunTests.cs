/*
 * Scripts are pipe-separated lines that TUdilRun.Load reads; Init then runs until a list waits for
 * the user, the script ends or an error halts it. A waiting list is answered with ActSel and
 * ActOk. The host hears of progress through events such as ShowItem, SelDesc, EndExec and
 * GTVQuery. Results are read through GetVar, codes, setVars and the Journal, which a later run
 * takes to replay the answers.
 */
namespace dalviVo.Tests;

/// <summary>
/// The configuration-script interpreter: one script with a list that waits for the user, then its
/// replay from the journal, then the rules and error stops of single opcodes.
/// </summary>
public class UdilRunTests
{
    // ip|opcode|parameters...|source file|source line|
    static readonly string[] SizeScript = {
        "1|DEF|QTY|NUM||2|f|1|",
        "2|DEF|CODE|STRING||LV1|f|2|",
        "3|LST|E|1|100|f|3|",
        "4|SHL|Size|f|4|",
        "5|SHI|Small|1|11|f|5|",
        "6|MOV|CODE|LV-S|f|6|",
        "7|SHI|Big|2|12|f|7|",
        "8|MOV|CODE|LV-B|f|8|",
        "9|ADD|QTY|3|f|9|",
        "10|LST|END||f|10|",
        "11|CMP|CODE|LV-B|f|11|",
        "12|JEQ|15|f|12|",
        "13|SEV|CODE|f|13|",
        "14|JMP|16|f|14|",
        "15|SELQ|BIG-KIT|QTY|f|15|",
        "16|SET|OUT_CODE|CODE|f|16|",
        "17|EOP|f|17|",
    };

    /// <summary>
    /// Load must succeed before Init starts the run; a journal, if given, is set first.
    /// </summary>
    static TUdilRun Start(string[] script, UdilJournal journal = null)
    {
        var run = new TUdilRun { Journal = journal };
        Assert.True(run.Load(script));
        run.Init();
        return run;
    }

    /// <summary>
    /// Appends an EOP line numbered one past the last, so short scripts need no end line.
    /// </summary>
    static TUdilRun RunText(params string[] lines) => Start(lines.Concat(new[] { $"{lines.Length + 1}|EOP|f|0|" }).ToArray());

    [Fact]
    public void ListSelectionConfirmedRunsToTheEndAndIsJournaled()
    {
        var shown = new List<string>();
        var selections = new List<string>();
        bool ended = false;
        var run = new TUdilRun();
        run.ShowItem += (s, e) => shown.Add(e.listItem.desc);
        run.SelDesc += (s, e) => selections.Add(e.code != "" ? $"{e.code}x{e.qty}" : e.desc);
        run.EndExec += (s, e) => ended = true;
        run.Load(SizeScript);
        run.Init();

        // Init stops at the first list, the E list titled Size, after showing its two items.
        Assert.True(run.IsWaiting());
        Assert.Equal("Size", run.curListTitle);
        Assert.Equal(new[] { "Small", "Big" }, shown);
        run.ActSel(2, true);
        // The list is run again: the item's MOV applies, and its ADD once, in the refresh pass.
        Assert.Equal("LV-B", run.GetVar("CODE"));
        // QTY started at 2 from its DEF; one ADD of 3 gives 5.
        Assert.Equal("5", run.GetVar("QTY"));
        // ActOk leaves the list. CODE equals LV-B, so JEQ jumps to the SELQ of BIG-KIT with
        // quantity QTY, and SET then records OUT_CODE.
        run.ActOk();

        Assert.True(ended);
        Assert.False(run.IsRunning());
        // SelDesc gives the list title with the chosen item, then the selected code with its
        // quantity.
        Assert.Equal(new[] { "Size :\n    Big", "BIG-KITx5" }, selections);
        Assert.Equal(("BIG-KIT", 5), (run.codes.Single().code, run.codes.Single().count));
        Assert.Equal(("OUT_CODE", "LV-B"), (run.setVars.Single().name, run.setVars.Single().value));
        // The journal keeps the list by its hash 100, and the chosen item, Big, by its hash 12
        // with value 1.
        UdilJournalList list = run.Journal.lists.Single();
        Assert.Equal(100, list.hash);
        Assert.Equal((12, "1"), (list.items.Single().hash, list.items.Single().val));
    }

    [Fact]
    public void JournalReplaysTheAnswersInBatch()
    {
        var first = Start(SizeScript);
        first.ActSel(2, true);
        first.ActOk();

        // Given the journal, Init answers the list itself and runs to the end without waiting.
        var replay = Start(SizeScript, first.Journal);
        Assert.False(replay.IsRunning());
        Assert.True(replay.FullBatchRun);
        Assert.Equal("LV-B", replay.GetVar("CODE"));
        Assert.Equal(5, replay.codes.Single().count);
    }

    [Fact]
    public void BatchReplayStopsAtTheRequestedList()
    {
        var first = Start(SizeScript);
        first.ActSel(1, true);
        first.ActOk();

        var run = new TUdilRun { Journal = first.Journal };
        run.Load(SizeScript);
        // Init(100) replays the journal up to the list with hash 100 and stops there.
        run.Init(100);
        Assert.True(run.IsWaiting());
        Assert.False(run.FullBatchRun);
        // The answer of the journal is already selected again, for the user to change.
        Assert.Equal("LV-S", run.GetVar("CODE"));
        run.ActOk();
        // Small: no jump, SEV selects the code held in CODE.
        Assert.Equal(("LV-S", 1), (run.codes.Single().code, run.codes.Single().count));
    }

    [Fact]
    public void ExclusiveListKeepsOneItemSelected()
    {
        var run = Start(SizeScript);
        run.ActSel(1, true);
        // Selecting Big after Small in the E list switches CODE from LV-S to LV-B.
        run.ActSel(2, true);
        Assert.Equal("LV-B", run.GetVar("CODE"));
        // Unselecting the only selected item of an E list selects it again.
        run.ActSel(2, false);
        Assert.Equal("LV-B", run.GetVar("CODE"));
        // QTY is still 5, so the ADD of Big did not count again on reselection.
        Assert.Equal("5", run.GetVar("QTY"));
    }

    [Fact]
    public void EditItemStoresItsVariableInTheJournal()
    {
        TUdilRun.ShowItemEventArgs shown = null;
        var run = new TUdilRun();
        run.ShowItem += (s, e) => shown = e;
        run.Load(new[] {
            "1|DEF|LEN|NUM||0|f|1|",
            "2|LST|O|1|200|f|2|",
            "3|SHE|Length|1|x#10#1#99|LEN|21|f|3|",
            "4|LST|END||f|4|",
            "5|EOP|f|5|" });
        run.Init();
        // SHE makes an edit item. The #-separated field gives default 10, min 1 and max 99, the
        // next field names LEN, and 21 is its hash.
        Assert.True(shown.listItem.isEdit);
        Assert.Equal((10, 1, 99, "LEN"), (shown.listItem.defVal, shown.listItem.min, shown.listItem.max, shown.listItem.targetVar));
        // The host writes the edited value into the variable itself before confirming.
        run.FindVar("LEN").value = "42";
        run.ActOk();
        Assert.Equal((21, "42"), (run.Journal.lists[0].items[0].hash, run.Journal.lists[0].items[0].val));
        Assert.False(run.IsRunning());
    }

    [Fact]
    public void HostAnswersGtvQueries()
    {
        var run = new TUdilRun();
        // The handler gets GTV's variable and parent names and answers in e.val.
        run.GTVQuery += (s, e) => e.val = e.var + "@" + e.varParent;
        run.Load(new[] { "1|DEF|V|STRING||a|f|1|", "2|GTV|V|x|PARENT|f|2|", "3|EOP|f|3|" });
        run.Init();
        Assert.Equal("V@PARENT", run.GetVar("V"));

        var refused = new TUdilRun();
        refused.GTVQuery += (s, e) => { e.val = "no"; e.err = true; };
        refused.Load(new[] { "1|DEF|V|STRING||a|f|1|", "2|GTV|V|x|PARENT|f|2|", "3|MOV|V|b|f|3|", "4|EOP|f|4|" });
        refused.Init();
        // The run stops on the host's error and the variable keeps its value.
        Assert.Equal("a", refused.GetVar("V"));
        Assert.True(refused.IsRunning());
    }

    [Fact]
    public void ArithmeticStackAndStringConcatenation()
    {
        // LDI pushes a number. ESU, EMU, EMO and EAD combine the top two with the deeper one
        // first, and STO stores the result in X. CCI appends text, and CCV appends a variable's
        // value.
        var run = RunText(
            "1|DEF|X|FLOAT||0|f|1|",
            "2|DEF|S|STRING||ab|f|2|",
            "3|LDI|7|f|3|",
            "4|LDI|2|f|4|",
            "5|ESU|f|5|",
            "6|LDI|3|f|6|",
            "7|EMU|f|7|",
            "8|LDI|-7|f|8|",
            "9|LDI|3|f|9|",
            "10|EMO|f|10|",
            "11|EAD|f|11|",
            "12|STO|X|f|12|",
            "13|CCI|S|cd|f|13|",
            "14|CCV|S|S|f|14|");
        // (7 - 2) * 3 + (-7 mod 3) = 15 - 1
        Assert.Equal("14", run.GetVar("X"));
        // CCI makes S abcd, then CCV appends S to itself.
        Assert.Equal("abcdabcd", run.GetVar("S"));
    }

    [Fact]
    public void StringComparisonMatchesOneOfTheAlternatives()
    {
        var run = RunText(
            "1|DEF|K|STRING||A|f|1|",
            "2|DEF|HIT|NUM||0|f|2|",
            "3|ADD|K|B|f|3|",
            "4|CMP|K|B|f|4|",
            "5|JNE|7|f|5|",
            "6|MOV|HIT|1|f|6|",
            "7|CMP|HIT|0|f|7|",
            "8|JGT|10|f|8|",
            "9|MOV|HIT|9|f|9|");
        // ADD on a string joins B after a bar, and CMP finds K equal to B, one of its
        // alternatives. Then HIT 1 compares above 0, so JGT jumps past the MOV of 9 to the end.
        Assert.Equal("A|B", run.GetVar("K"));
        Assert.Equal("1", run.GetVar("HIT"));

        // A quantity compare after a string compare orders as numbers: the quantity 1 is above 0.
        var quantity = RunText(
            "1|DEF|K|STRING||A|f|1|",
            "2|DEF|HIT|NUM||0|f|2|",
            "3|CMP|K|A|f|3|",
            "4|CPR|x|0|f|4|",
            "5|JGT|7|f|5|",
            "6|JMP|8|f|6|",
            "7|MOV|HIT|1|f|7|");
        Assert.Equal("1", quantity.GetVar("HIT"));
    }

    [Fact]
    public void CodesAreSummedAndRenamed()
    {
        // A1 gets 3 from the LDR, then 1, then 2 from SELQ, making 6; REP renames it B1, and C1
        // never appears.
        var run = RunText(
            "1|DEF|N|NUM||3|f|1|",
            "2|LDR|x|N|f|2|",
            "3|SEL|A1|f|3|",
            "4|SEL|A1|f|4|",
            "5|SELQ|A1|2|f|5|",
            "6|REP|A1|B1|f|6|",
            "7|LDR|x|0|f|7|",
            "8|SEL|C1|f|8|");
        // LDR loads the quantity of the next SEL only; a zero quantity selects nothing.
        Assert.Equal(("B1", 6), (run.codes.Single().code, run.codes.Single().count));
    }

    [Fact]
    public void ErrorsStopTheRun()
    {
        // MOV to the undefined B halts the run without ending it, so A keeps 5 and IsRunning stays
        // true.
        var undefined = RunText("1|DEF|A|NUM||5|f|1|", "2|MOV|B|2|f|2|", "3|MOV|A|3|f|3|");
        Assert.Equal("5", undefined.GetVar("A"));
        Assert.True(undefined.IsRunning());
        // ADD to an undefined variable halts the run the same way.
        var added = RunText("1|DEF|A|NUM||5|f|1|", "2|ADD|B|2|f|2|", "3|MOV|A|3|f|3|");
        Assert.Equal("5", added.GetVar("A"));

        // EDI dividing 1 by 0 halts the run before the MOV.
        var division = RunText("1|DEF|A|NUM||5|f|1|", "2|LDI|1|f|2|", "3|LDI|0|f|3|", "4|EDI|f|4|", "5|MOV|A|3|f|5|");
        Assert.Equal("5", division.GetVar("A"));

        bool cleared = false;
        // ERR halts the run and raises ClearVisual.
        var raised = new TUdilRun();
        raised.ClearVisual += (s, e) => cleared = true;
        raised.Load(new[] { "1|DEF|A|NUM||5|f|1|", "2|ERR|f|2|", "3|MOV|A|3|f|3|", "4|EOP|f|4|" });
        raised.Init();
        Assert.True(cleared);
        Assert.Equal("5", raised.GetVar("A"));
    }

    [Fact]
    public void EndlessLoopEndsAtTheInstructionLimit()
    {
        bool ended = false;
        var run = new TUdilRun();
        run.EndExec += (s, e) => ended = true;
        // JMP 1 loops on itself; once the instruction limit is reached, the run ends and raises
        // EndExec.
        run.Load(new[] { "1|JMP|1|f|1|", "2|EOP|f|2|" });
        run.Init();
        Assert.False(run.IsRunning());
        Assert.True(ended);
    }

    [Fact]
    public void AbortClearsTheRun()
    {
        var run = Start(SizeScript);
        // After Abort, GetVar gives an empty string for CODE.
        run.Abort();
        Assert.False(run.IsRunning());
        Assert.Equal("", run.GetVar("CODE"));
        // A confirmation after the abort runs nothing.
        run.ActSel(2, true);
        Assert.Empty(run.codes);
    }

    [Fact]
    public void LoadNeedsTwoLinesSplitByCrLf()
    {
        var run = new TUdilRun();
        // Lines split only by LF read as one line, and Load returns false; with CR LF it succeeds.
        Assert.False(run.Load("1|EOP|f|1|\n2|EOP|f|2|"));
        Assert.True(run.Load("1|DEF|A|NUM||4|f|1|\r\n2|EOP|f|2|"));
        // The stream overload accepts LF line ends and a trailing newline.
        using var stream = new MemoryStream(System.Text.Encoding.ASCII.GetBytes("1|DEF|A|NUM||4|f|1|\n2|EOP|f|2|\n"));
        Assert.True(run.Load(stream));
        run.Init();
        Assert.Equal("4", run.GetVar("A"));
    }

    [Fact]
    public void RestartComboListsTheJournaledLists()
    {
        var first = Start(SizeScript);
        first.ActSel(2, true);
        first.ActOk();
        TUdilRun.RestartComboEventArgs combo = null;
        var run = new TUdilRun { Journal = first.Journal };
        run.SetRestartCombo += (s, e) => combo = e;
        run.Load(SizeScript);
        run.Init();
        // SetRestartCombo offers the journaled list by its hash 100, with the title Size as its
        // text.
        Assert.Equal((100, "Size"), (combo.Items.Single().hash, combo.Items.Single().ToString()));
    }
}
