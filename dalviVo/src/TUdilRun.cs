/*
 * Interprets a program of pipe-separated opcode lines, one instruction per line, keeping typed
 * variables, a numeric expression stack and a tally of selected codes with quantities. Load stores
 * the lines, and Init resets state and calls Run, which steps ProcessOpcode until the program
 * ends, fails or stops at the end of a selection list to wait for input. The host answers through
 * ActSel, which re-executes the list body from its LST line, and through ActOk, which records the
 * choices in Journal and resumes. On Init, lists already recorded in Journal are replayed without
 * waiting, until one has no entry or is the requested stop list.
 */
using System;
using System.Collections.Generic;
using System.Linq;

public class TUdilRun
{
    /// <summary>
    /// Program lines; the instruction pointer curIp is 1-based, so line n is code[n - 1].
    /// </summary>
    string[] code;
    List<TVar> vars = new List<TVar>();
    /// <summary>
    /// Copy of vars taken when a list is first entered; the first ActSel pass restores vars from it
    /// so list effects are not applied twice.
    /// </summary>
    List<TVar> saveVars = new List<TVar>();
    /// <summary>
    /// Values exported by SET, one per name, readable by the host.
    /// </summary>
    public List<TVar> setVars = new List<TVar>();
    /// <summary>
    /// Selected codes with accumulated quantities, filled by SEL, SEV, SELQ and SEVQ and renamed by
    /// REP.
    /// </summary>
    public List<TSelCode> codes = new List<TSelCode>();
    /// <summary>
    /// Items shown by the current list, matched by id and description across re-executions so their
    /// selected flags survive.
    /// </summary>
    List<TListItem> listItems = new List<TListItem>();

    /// <summary>
    /// Set by CMP or CPR and consumed by the next conditional jump through EvaluateComparison.
    /// </summary>
    TVar cmpVar;
    UdilValType cmpValType;
    string cmpVal1, cmpVal2;

    bool err = false;
    string errMsg = "";

    /// <summary>
    /// listIp is the 1-based position of the current LST line, where ActSel resumes. selQty is the
    /// pending quantity for the next selection opcode and returns to 1 after each one.
    /// stopBatchListHash stays -1 unless Init was given a stop list.
    /// </summary>
    int curIp = 0, ipcount, listNo, listHash, stopBatchListHash, listIp, selQty;
    /// <summary>
    /// runningBatch starts true after Reset and stays so while lists found in Journal are replayed
    /// and confirmed automatically. inActSel marks the re-executions made by ActSel, so that Run
    /// stops at the list end without replaying or confirming.
    /// </summary>
    bool eop = false, inList = false, listRefresh = false, runningBatch, inActSel, comboSetup;

    /// <summary>
    /// waitInput is true while the program sits at a list end waiting for ActSel or ActOk.
    /// FullBatchRun is set when the program ended with runningBatch still true.
    /// </summary>
    public bool waitInput, FullBatchRun;
    public string curListTitle;
    string listMode;
    TListItem curItem;

    public object Tag;
    public UdilJournal Journal;

    public event EventHandler ClearVisual;
    public event EventHandler EndExec;

    public TUdilRun()
    {
        Reset();            
    }

    /// <summary>
    /// Returns the first variable whose name matches under string.Compare, a culture-sensitive,
    /// case-sensitive comparison; null when none does.
    /// </summary>
    public TVar FindVar(string name)
    {
        for (int i = 0, c = vars.Count; i < c;i++ )
        {
            TVar v = vars[i];
            if (string.Compare(v.name, name) == 0)
                return v;
        }
        return null;
    }

    List<double> expStack = new List<double>();

    /// <summary>
    /// Returns false and leaves the list unchanged for a duplicate name. Numeric variables start as
    /// "0", and strings and any other type as an empty string.
    /// </summary>
    bool AddVar(string name, string type)
    {
        TVar var = FindVar(name);
        if (var!=null)
            return false;
        UdilValType uType = TVar.Str2Typ(type);
        string sValue = "";
        switch(uType)
        {
            case UdilValType.VT_INT:
            case UdilValType.VT_FLOAT:
                sValue = "0";
                break;

            case UdilValType.VT_STRING:
                sValue = "";
                break;
        }

        TVar newVar = new TVar(uType, name, sValue);
        vars.Add(newVar);
        return true;
    }


    TSelCode FindCode(string code)
    {
        for (int i = 0, c = codes.Count; i < c; i++)
        {
            TSelCode cd = codes[i];
            if (string.Compare(cd.code, code) == 0)
                return cd;
        }
        return null;
    }

    /// <summary>
    /// Appends without checking for an existing entry, so callers look the code up with FindCode
    /// first and add to its count instead.
    /// </summary>
    TSelCode AddCode(string code, int qty = 1)
    {
        TSelCode cd = new TSelCode(code, qty);
        codes.Add(cd);
        return cd;
    }


    /// <summary>
    /// An undefined name gives an empty string rather than null.
    /// </summary>
    public string GetVar(string name)
    {
        string retVal = "";

        TVar v = FindVar(name);
        if (v == null)
            return retVal;

        return v.value;
    }

    /// <summary>
    /// Reads the stream twice, once to count lines for the array size and again after rewinding to
    /// fill it, so the stream must be seekable. Closing the reader also closes the stream. The
    /// result is true only for two or more lines, since GetUpperBound(0) of an n-line array is n -
    /// 1.
    /// </summary>
    public bool Load(System.IO.Stream fn)
    {
        System.IO.StreamReader sr = new System.IO.StreamReader(fn);

        int nLines = 0;
        for (;;)
        {
            string line = sr.ReadLine();
            if (line == null)
                break;
            nLines++;
        }

        code = new string[nLines];
        nLines = 0;
        sr.BaseStream.Seek(0, System.IO.SeekOrigin.Begin);
        for (;;)
        {
            string line = sr.ReadLine();
            if (line == null)
                break;
            code[nLines++] = line;
        }

        sr.Close();
        return (code.GetUpperBound(0) > 0);
    }

    /// <summary>
    /// Keeps a reference to the caller's array rather than a copy, so later changes to that array
    /// reach the program. Returns true only for two or more lines.
    /// </summary>
    public bool Load(string[] fn)
    {
        code = new string[fn.GetUpperBound(0)];
        code = fn;
        return (code.GetUpperBound(0) > 0);
    }

    /// <summary>
    /// Splits only on CR LF; text with bare LF line ends arrives as a single line, and Load then
    /// returns false.
    /// </summary>
    public bool Load(string opc)
    {
        string[] lines = opc.Split(new string[] {"\r\n"}, StringSplitOptions.None);
        return Load(lines);
    }

    /// <summary>
    /// Both operands are parsed as int and as double, and any that fail to parse count as -1, so an
    /// unparsable integer value equals the literal -1. Ordering tests on strings and unknown
    /// comparison names fall through to false.
    /// </summary>
    bool EvaluateComparison(string cmp)
    {
        int val1 = -1, val2 = -1;
        double dval1 = -1, dval2 = -1;

        if (!int.TryParse(cmpVal1, out val1))
            val1 = -1;
        if (!int.TryParse(cmpVal2, out val2))
            val2 = -1;

        if (!double.TryParse(cmpVal1, out dval1))
            dval1 = -1;
        if (!double.TryParse(cmpVal2, out dval2))
            dval2 = -1;

        if (cmp == "EQ")
            switch (cmpValType)
            {
                case UdilValType.VT_STRING:
                    // The variable's value is split on '|' and EQ holds when the literal equals
                    // one of the pieces: value "A|B" with literal "B" gives EQ true and NE false.
                    return Array.IndexOf(cmpVal1.Split('|'), cmpVal2) == -1 ? false : true;

                case UdilValType.VT_INT:
                    return val1 == val2;

                case UdilValType.VT_FLOAT:
                    return dval1 == dval2;
            }
        else if (cmp == "NE")
            switch (cmpValType)
            {
                case UdilValType.VT_STRING:
                    return Array.IndexOf(cmpVal1.Split('|'), cmpVal2) == -1;

                case UdilValType.VT_INT:
                    return val1 != val2;

                case UdilValType.VT_FLOAT:
                    return dval1 != dval2;
            }
        else if (cmp == "GT")
            switch (cmpValType)
            {
                case UdilValType.VT_INT:
                    return val1 > val2;

                case UdilValType.VT_FLOAT:
                    return dval1 > dval2;
            }
        else if (cmp == "LT")
            switch (cmpValType)
            {
                case UdilValType.VT_INT:
                    return val1 < val2;

                case UdilValType.VT_FLOAT:
                    return dval1 < dval2;
            }
        else if (cmp == "GE")
            switch (cmpValType)
            {
                case UdilValType.VT_INT:
                    return val1 >= val2;

                case UdilValType.VT_FLOAT:
                    return dval1 >= dval2;
            }
        else if (cmp == "LE")
            switch (cmpValType)
            {
                case UdilValType.VT_INT:
                    return val1 <= val2;

                case UdilValType.VT_FLOAT:
                    return dval1 <= dval2;
            }

        return false;
    }

    /// <summary>
    /// Splits a line on '|': field 0 is the position, field 1 the opcode, and fields 2 and 3 the
    /// first two parameters, so at least four fields are required. The two fields before the last
    /// are taken as source file and source line, and optional parameters that landed on those
    /// fields are blanked. For example, "5|MOV|X|"abc"|main|12|" gives par1 X, par2 abc, par3 and
    /// par4 empty, srcFn main and srcLn 12. Only par1 and par2 lose enclosing double quotes.
    /// </summary>
    static void DecodeOpcode(string s, out string ip, out string opc, out string par1, out string par2, out string par3, out string par4, out string par5, out string srcLn, out string srcFn)
    {
        string[] opcode = s.Split('|');

        ip = opcode[0];
        opc = opcode[1];
        par1 = opcode[2];
        par2 = opcode[3];
        if (opcode.GetUpperBound(0) > 4)
            par3 = opcode[4];
        else
            par3 = "";

        if (opcode.GetUpperBound(0) > 5)
            par4 = opcode[5];
        else
            par4 = "";

        if (opcode.GetUpperBound(0) > 6)
            par5 = opcode[6];
        else
            par5 = "";

        srcLn = opcode[opcode.GetUpperBound(0) - 1];
        srcFn = opcode[opcode.GetUpperBound(0) - 2];

        if (par2 == srcFn || par2 == srcLn)
            par2 = "";

        if (par3 == srcFn || par3 == srcLn)
            par3 = "";

        if (par4 == srcFn || par4 == srcLn)
            par4 = "";

        if (par5 == srcFn || par5 == srcLn)
            par5 = "";

        if (!string.IsNullOrEmpty(par1))
        {
            if (par1[0] == '"' && par1[par1.Length - 1] == '"') 
                par1 = par1.Substring(1, par1.Length - 2);
        }

        if (!string.IsNullOrEmpty(par2))
        {
            if (par2[0] == '"' && par2[par2.Length - 1] == '"')
                par2 = par2.Substring(1, par2.Length - 2);
        }
    }

    /// <summary>
    /// Executes the line at curIp and then advances curIp by one, so jumps store their target minus
    /// one. Several branches that meet an undefined variable set err and return before advancing,
    /// and Run then stops on err.
    /// </summary>
    void ProcessOpcode()
    {
        string ip, opc, par1, par2, par3, par4, par5, srcLn, srcFn;

        DecodeOpcode(code[curIp-1], out ip, out opc, out par1, out par2, out par3, out par4, out par5, out srcLn, out srcFn);

        // A duplicate definition sets err but keeps the existing variable, and par4 is still
        // written into it as the initial value.
        if (opc == "DEF")
        {
            if (FindVar(par1) != null)
            {
                err = true;
                errMsg = "Duplicate variable definition";
            }
                
            AddVar(par1, par2);

            if(par4!=string.Empty)
                FindVar(par1).Set(par4);                
        }
        else if (opc == "MOV")
        {
            TVar destVar = FindVar(par1);
            if (destVar == null)
            {
                err = true;
                errMsg = "Undefined variable";
            }
            else
            {
                // Inside a list, the move applies only while the item last shown by SHI or SHE is
                // selected, so a MOV in a list body needs such an item before it.
                if (!inList || (inList && curItem.selected))
                    destVar.Set(par2);
            }
        }
        else if (opc == "ADD")
        {
            TVar destVar = FindVar(par1);
            if (destVar == null)
            {
                err = true;
                errMsg = "Undefined variable";
                return;
            }
            string sDest = destVar.value;
            // Outside lists the add always applies. Inside one it applies only in the refresh pass
            // of ActSel and only for a selected item, so each re-execution adds once on top of the
            // values restored from saveVars.
            if (!inList)
                destVar.Add(par2);
            else
            {
                if (listRefresh && inList && curItem.selected)
                    destVar.Add(par2);
            }
        }
        else if (opc == "GTV" || opc == "GTO")
        {
            TVar destVar = FindVar(par1);
            if (destVar == null)
            {
                err = true;
                errMsg = "Undefined variable";
            }

            if (destVar != null)
            {
                // The host supplies the value: it receives the variable name, par3 and the current
                // value, and either sets err or returns a new value. With no handler the variable
                // stays unchanged.
                if (GTVQuery != null)
                {
                    GTVEventArgs v = new GTVEventArgs(destVar.name, par3, destVar.value, false);                    
                    GTVQuery(this, v);
                    err = v.err;
                    if (!err)
                        destVar.value = v.val;
                }
            }
        }
        else if (opc == "LST")
        {
            // par1 is the selection mode (ActSel treats "E" and "O" specially) or END, par2 the
            // list number and par3 its journal hash. END leaves the list and sets waitInput, which
            // makes Run stop.
            inList = par1 != "END";
            if (inList)
            {
                if (ClearVisual!=null)
                    ClearVisual(this, new EventArgs());

                int no = Convert.ToInt32(par2);
                // A different number means a new list: its start, mode and hash are recorded,
                // items are dropped and variables are copied into saveVars. The same number means
                // the body is running again, as ActSel does: outside the refresh pass the snapshot
                // is restored, and every item is hidden until SHI or SHE shows it again.
                if (no != listNo)
                {
                    listRefresh = false;
                    listNo = no;

                    listHash = Convert.ToInt32(par3);

                    listIp = curIp;
                    listMode = par1;
                    listItems.Clear();

                    saveVars.Clear();
                    foreach (TVar var in vars)
                        saveVars.Add(new TVar(var));
                }
                else
                {
                    if (!listRefresh)
                    {
                        vars.Clear();
                        foreach (TVar var in saveVars)
                            vars.Add(new TVar(var));
                    }

                    foreach (TListItem li in listItems)
                    {
                        li.visible = false;
                    }
                }
            }
            else
                waitInput = true;
        }
        else if (opc == "SHL")
        {
            curListTitle = par1;
            if(SetTitle!=null)
                SetTitle(this, new SetTitleEventArgs(par1));
        }
        else if (opc == "SHI")
        {
            // Items are matched on id and description, so one shown again on a re-execution keeps
            // its selected flag. ShowItem fires only when an item turns visible, so once per pass.
            int id = Convert.ToInt32(par2);
            TListItem newItem = new TListItem(id, Convert.ToInt32(par3), par1, false, false);

            bool found = false;
            foreach (TListItem li in listItems)
            {
                if (li.id == id && li.desc == par1)
                {
                    curItem = li;
                    found = true;
                    break;
                }
            }

            if (!found)
            {
                listItems.Add(newItem);
                curItem = newItem;
            }

            if (!curItem.visible)
            {
                curItem.visible = true;
                if (ShowItem != null)
                    ShowItem(this, new ShowItemEventArgs(curItem, false));
            }
        }
        else if (opc == "SHE")
        {
            // par3 holds '#'-separated edit data whose fields 1 to 3 are default, minimum and
            // maximum, so "e#5#0#10" gives 5, 0 and 10. par4 names the variable the edit writes,
            // and par5 goes to the item constructor. These are set only when the item turns
            // visible.
            int id = Convert.ToInt32(par2);
            TListItem newItem = new TListItem(id, Convert.ToInt32(par5), par1, false, false);

            bool found = false;
            foreach (TListItem li in listItems)
            {
                if (li.id == id && li.desc == par1)
                {
                    curItem = li;
                    found = true;
                    break;
                }
            }

            if (!found)
            {
                listItems.Add(newItem);
                curItem = newItem;
            }

            if (!curItem.visible)
            {
                curItem.visible = true;
                curItem.isEdit = true;
                curItem.targetVar = par4;
                string[] editInfo = par3.Split('#');
                curItem.defVal = Convert.ToInt32(editInfo[1]);
                curItem.min = Convert.ToInt32(editInfo[2]);
                curItem.max = Convert.ToInt32(editInfo[3]);
                if (ShowItem != null)
                    ShowItem(this, new ShowItemEventArgs(curItem, false));
            }
        }
        else if (opc == "CMP")
        {
            cmpVar = FindVar(par1);
            if (cmpVar == null)
            {
                err = true;
                errMsg = "Undefined variable";
                return;
            }

            // The type comes from the variable, so the literal in par2 is compared as that type.
            cmpValType = cmpVar.type;
            cmpVal1 = cmpVar.value;

            cmpVal2 = par2;
        }
        else if (opc == "JMP")
        {
            // Targets are 1-based line numbers: JMP 10 stores 9, the increment below makes 10, and
            // the next step reads code[9].
            curIp = Convert.ToInt32(par1) - 1;
        }
        else if (opc[0] == 'J')
        {
            // Characters 1 and 2 name the comparison, so JEQ tests EQ; JMP is matched above,
            // before this branch.
            string cmp = opc.Substring(1, 2);
            if (EvaluateComparison(cmp))
                curIp = Convert.ToInt32(par1) - 1;
        }
        else if (opc == "LDR")
        {
            // The quantity comes from an INT variable or, when no variable has that name, from an
            // integer literal, and negative values become 0. A non-INT variable sets err, but its
            // value is still converted.
            TVar var = FindVar(par2);
            if (var == null)
            {
                try
                {
                    selQty = Convert.ToInt32(par2);
                }
                catch
                {
                    err = true;
                    errMsg = "Undefined variable";
                }
            }

            if (var != null && var.type != UdilValType.VT_INT)
            {
                err = true;
                errMsg = "Variable type mismatch";
            }

            if (var != null)
                selQty = Convert.ToInt32(var.value);

            if (selQty <= 0)
                selQty = 0;
        }
        else if (opc == "CPR")
        {
            // Compares the pending quantity as an integer with the literal in par2, for a
            // following conditional jump.
            cmpValType = UdilValType.VT_INT;
            cmpVal1 = Convert.ToString(selQty);
            cmpVal2 = par2;
        }
        else if (opc == "DEC")
        {
            selQty--;
        }
        else if (opc == "SEL")
        {
            // Adds the pending quantity to the code's count, creating the entry if new, and
            // reports it through SelDesc; a zero quantity adds nothing. The quantity then returns
            // to 1, so LDR with 3, SEL A, SEL B adds 3 to A and 1 to B.
            if (selQty > 0)
            {
                TSelCode cd = FindCode(par1);
                if (cd != null)
                    cd.count += selQty;
                else
                    AddCode(par1, selQty);

                SelDescEventArgs sdw = new SelDescEventArgs(selQty, par1, "");
                if (SelDesc != null)
                    SelDesc(this, sdw);
            }
            selQty = 1;
        }
        else if (opc == "SEV")
        {
            // The code name is the variable's value. Unlike SEL, the count is added even when the
            // quantity is zero or negative, and SelDesc is not raised.
            TVar var = FindVar(par1);
            if (var == null)
            {
                err = true;
                errMsg = "Undefined variable";
                return;
            }

            TSelCode cd = FindCode(var.value);
            if (cd != null)
                cd.count += selQty;
            else
                AddCode(var.value, selQty);
            selQty = 1;
        }
        else if (opc == "SELQ")
        {
            // Takes the quantity from par2 as an integer, else from the variable it names. An
            // undefined variable makes the inner access throw too, giving 0.
            try
            {
                selQty = Convert.ToInt32(par2);
            }
            catch
            {
                TVar var = FindVar(par2);
                try
                {
                    selQty = Convert.ToInt32(var.value);
                }
                catch
                {
                    selQty = 0;
                }
            }

            if (selQty > 0)
            {
                TSelCode cd = FindCode(par1);
                if (cd != null)
                    cd.count += selQty;
                else
                    AddCode(par1, selQty);

                SelDescEventArgs sdw = new SelDescEventArgs(selQty, par1, "");
                if (SelDesc != null)
                    SelDesc(this, sdw);
            }

            selQty = 1;
        }
        else if (opc == "SEVQ")
        {
            // Follows the same quantity rules as SELQ, but the code name is the value of variable
            // par1, and there is no positive check or SelDesc.
            try
            {
                selQty = Convert.ToInt32(par2);
            }
            catch
            {
                TVar var = FindVar(par2);
                try
                {
                    selQty = Convert.ToInt32(var.value);
                }
                catch
                {
                    selQty = 0;
                }
            }

            TVar var2 = FindVar(par1);
            if (var2 == null)
            {
                err = true;
                errMsg = "Undefined variable";
                return;
            }

            TSelCode cd2 = FindCode(var2.value);
            if (cd2 != null)
                cd2.count += selQty;
            else
                AddCode(var2.value, selQty);
            selQty = 1;
        }
        else if (opc == "REP")
        {
            // Renames every tallied entry whose code equals par1, keeping its count.
            foreach (TSelCode cd in codes)
            {
                if (cd.code == par1)
                    cd.code = par2;
            }
        }
        else if (opc == "EOP")
        {
            eop = true;
        }
        else if (opc == "SET")
        {
            // Copies variable par2 into the exported entry par1: a new name is created with the
            // source type, while an existing name gets only its value replaced.
            TVar accVar = FindVar(par2);

            if (accVar == null)
            {
                err = true;
                errMsg = "Undefined variable";
                return;
            }

            // already exist?
            bool found = false;
            foreach (TVar var in setVars)
            {
                if (var.name == par1)
                {
                    found = true;
                    var.value = accVar.value;
                    break;
                }
            }

            // nope, let's add it
            if (!found)
            {
                TVar var = new TVar(accVar.type, par1, accVar.value);
                setVars.Add(var);
            }
        }
        else if (opc == "ERR")
        {
            // Marks failure without touching errMsg, which stays as it was (empty after Reset).
            err = true;
            if (ClearVisual != null)
                ClearVisual(this, new EventArgs());
        }
        else if (opc == "CCI")
        {
            TVar destVar = FindVar(par1);
            if (destVar == null)
            {
                err = true;
                errMsg = "Undefined variable";
                return;
            }
            // Appends the literal text whatever the variable's type.
            destVar.value += par2;
        }
        else if (opc == "CCV")
        {
            TVar destVar = FindVar(par1);
            TVar srcVar = FindVar(par2);
            if (destVar == null || srcVar == null)
            {
                err = true;
                errMsg = "Undefined variable";
                return;
            }
            destVar.value += srcVar.value;
        }
        else if (opc == "LDV")
        {
            // The expression opcodes form a postfix evaluator on expStack: LDV, LDI and LDF push,
            // arithmetic opcodes pop two and push one, and STO pops into a variable. Numbers are
            // parsed, and later written, with the current culture.
            TVar var = FindVar(par1);
            if (var == null)
            {
                err = true;
                errMsg = "Undefined variable";
                return;
            }

            expStack.Add(Convert.ToDouble(var.value));
        }
        else if (opc == "LDI")
        {
            double d = Convert.ToInt32(par1);
            expStack.Add(d);
        }
        else if (opc == "LDF")
        {
            double d = Convert.ToDouble(par1);
            expStack.Add(d);
        }
        else if (opc == "EAD")
        {
            // The top of the stack is the right operand, and the entry below it the left.
            double p2 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            double p1 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            p1 += p2;

            expStack.Add(p1);
        }
        else if (opc == "ESU")
        {
            // For example, LDI 7, LDI 2 then ESU pops 2 and 7 and pushes 5.
            double p2 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            double p1 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            p1 -= p2;

            expStack.Add(p1);
        }
        else if (opc == "EMU")
        {
            double p2 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            double p1 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            p1 *= p2;

            expStack.Add(p1);
        }
        else if (opc == "EDI")
        {
            double p2 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            double p1 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            // On a zero divisor both operands are already popped and nothing is pushed back when
            // err stops the run.
            if (p2 != 0)
            {
                p1 /= p2;
                expStack.Add(p1);
            }
            else
            {
                err = true;
                errMsg = "Division by zero";
            }
        }
        else if (opc == "EMO")
        {
            double p2 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            double p1 = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            // Gives the remainder with the quotient truncated toward zero, so its sign follows the
            // dividend: 7 and -2 give 7 - (-3 × -2) = 1, and -7 and 2 give -1.
            p1 -= (int)(p1 / p2) * p2;
            expStack.Add(p1);
        }
        else if (opc == "ECP")
        {
        }
        else if (opc == "STO")
        {
            TVar par1v = FindVar(par1);

            if (par1v == null)
            {
                err = true;
                errMsg = "Undefined variable";
                return;
            }

            double accVal = expStack[expStack.Count - 1];
            expStack.RemoveAt(expStack.Count - 1);

            // Stored as text through double.ToString, so 2.0 becomes "2".
            par1v.value = accVal.ToString();
        }

        // Counts every instruction that reaches this point since Reset, including those run by
        // ActSel re-executions; the 20000th ends the program with an error.
        curIp++;
        if (ipcount++ >= 20000)
        {
            eop = err = true;
            errMsg = "Context exceeded the maximum executed instructions limit";
        }
    }

    /// <summary>
    /// Acts only while waiting at a list end. It sets the item's flag, applies the list mode, then
    /// runs the list body twice from its LST line: first restoring variables from saveVars so MOVs
    /// reflect the new selection, then as the refresh pass in which ADDs apply. Both runs normally
    /// stop at LST END because inActSel is set, which leaves waitInput true again.
    /// </summary>
    public void ActSel(int itemId, bool selected)
    {
        if (waitInput == false)
            return;

        TListItem li = null;

        inActSel = true;

        foreach (TListItem x in listItems)
            if (x.id == itemId)
            {
                li = x;
                x.selected = selected;
                break;
            }

        if (li == null)
        {
            inActSel = false;
            return;
        }

        // Mode "E" always clears the other items. Mode "O" clears them only when this item was
        // just selected, so all items may end up unselected.
        if (listMode == "E" || (listMode == "O" && li.selected))
        {
            foreach (TListItem x in listItems)
                if (!ReferenceEquals(x, li) && x.selected) x.selected = false;
        }

        // The loop above has already cleared the others in mode "E", so none can be selected here,
        // and deselecting an item in that mode always leaves it selected.
        if (listMode == "E" && !li.selected)
        {
            //empty set not allowed in Exclusive selection
            bool forced = true;
            foreach (TListItem x in listItems)
                if (!ReferenceEquals(x, li) && x.selected)
                {
                    forced = false;
                    break;
                }

            if (forced) li.selected = true;
        }

        waitInput = false;
        curIp = listIp;
        listRefresh = false;
        Run();

        waitInput = false;
        curIp = listIp;
        listRefresh = true;
        Run();
        listRefresh = false;

        inActSel = false;
    }

    /// <summary>
    /// Finds or creates the journal list for the current hash, even when not waiting. If waiting,
    /// it rewrites one entry per item: an edit item stores its target variable's value, a selected
    /// item stores "1", and an unselected one is removed. SelDesc receives the title followed by
    /// each selected non-edit description on its own indented line. Outside batch replay it resumes
    /// Run; during replay, Run's own loop continues after this returns.
    /// </summary>
    public void ActOk()
    {
        UdilJournalList list = Journal.lists.FirstOrDefault(x => x.hash == listHash);
        if (list == null)
        {
            list = new UdilJournalList(listHash);
            Journal.lists.Add(list);                
        }

        if (!waitInput)
            return;

        string sDescStr = string.Format("{0} :", curListTitle);

        foreach (TListItem li in listItems)
        {
            if (li.selected && !li.isEdit)
                sDescStr += string.Format("\n    {0}", li.desc);

            UdilJournalItem ji = list.items.FirstOrDefault(x => x.hash == li.hash);
            if (ji != null)
                list.items.Remove(ji);

            if (li.isEdit)
                list.items.Add(new UdilJournalItem(li.hash, FindVar(li.targetVar).value));
            else if (li.selected)
                list.items.Add(new UdilJournalItem(li.hash, "1"));
        }

        if (SelDesc != null)
            SelDesc(this, new SelDescEventArgs(0, "", sDescStr));

        waitInput = false;

        if (!runningBatch)
            Run();
    }

    /// <summary>
    /// The replay runs twice because each ActSel re-executes the list, which can add items and
    /// change selections. Count is re-read on every iteration so added items are visited, and an
    /// index that cannot be read is skipped. Edit items get their journal value and a ShowItem
    /// update; other items are selected through ActSel when their entry is "1", and other values
    /// are ignored.
    /// </summary>
    private void ReplaySelections(UdilJournalList list)
    {
        for (int pass = 0; pass < 2; pass++)
            for (int j = 0; j < listItems.Count; j++)
            {
                TListItem li = null;
                try
                {
                    li = listItems[j];
                }
                catch
                {
                    continue;
                }

                UdilJournalItem ji = list.items.FirstOrDefault(x => x.hash == li.hash);

                if (ji != null)
                {
                    if (li.isEdit)
                    {
                        ShowItemEventArgs e = new ShowItemEventArgs(li, true, ji.val);
                        if (ShowItem != null)
                            ShowItem(this, e);

                        FindVar(li.targetVar).value = ji.val;
                    }
                    else
                        if (ji.val == "1" && !li.selected)
                        {
                            ActSel(li.id, true);
                        }
                }
            }
    }

    /// <summary>
    /// Steps until program end, an error or a list end. At a list end it raises EndList and,
    /// outside ActSel, replays the journal entry for that list. With no entry, or at the requested
    /// stop list, batch mode ends and Run returns to wait for the user; otherwise ActOk confirms
    /// the list and stepping continues. Returns err.
    /// </summary>
    bool Run()
    {
        for (;;)
        {
            ProcessOpcode();

            if (!eop && !err && !waitInput)
                continue;

            // Without an error, only a pending wait outside a list continues to the journal
            // handling below; any other stop breaks the loop.
            if (err || !waitInput || inList)
                break;

            if (EndList != null)
                EndList(this, new EndListEventArgs(listMode, listNo));

            UdilJournalList list = Journal.lists.FirstOrDefault(x => x.hash == listHash);

            if (inActSel)
                break;

            if (list == null)
            {
                runningBatch = false;
                break;
            }

            ReplaySelections(list);

            if (list.hash == stopBatchListHash)
                runningBatch = false;

            if (!runningBatch)
                break;
            ActOk();
        }

        if (eop)
        {
            // Reaching the end still in batch mode means every list was answered from the journal.
            if (runningBatch)
                FullBatchRun = true;

            if (ClearVisual != null)
                ClearVisual(this, new EventArgs());
            if (EndExec != null)
                EndExec(this, new EventArgs());
            if (SetTitle != null)
                SetTitle(this, new SetTitleEventArgs("Configurazione terminata"));
            // Builds the restart list here unless it was already built.
            if (SetRestartCombo != null)
                if (!comboSetup)
                    SetupRestartCombo();
        }

        return err;
    }

    /// <summary>
    /// Offers a restart entry for each list that has a journal record. It scans for LST lines other
    /// than END, takes the title from the SHL line that must follow directly, and adds hash and
    /// title when Journal holds that hash. The loop stops before the last line, so code[i + 1]
    /// always exists. With an empty or missing journal the event fires with no items and comboSetup
    /// stays false.
    /// </summary>
    private void SetupRestartCombo()
    {
        RestartComboEventArgs e = new RestartComboEventArgs();

        if (SetRestartCombo != null)
        {
            if (Journal == null || Journal.lists.Count == 0)
            {
                SetRestartCombo(this, e);
                return;
            }

            // locate all the LST and SHL opcodes
            for (int i = 0, c = code.GetUpperBound(0); i < c; i++)
            {
                if (code[i] == string.Empty)
                    continue;

                string ip, opc, par1, par2, par3, par4, par5, srcLn, srcFn;

                DecodeOpcode(code[i], out ip, out opc, out par1, out par2, out par3, out par4, out par5, out srcLn, out srcFn);

                if (opc == "LST" && par1 != "END")
                {
                    int lstHash = Convert.ToInt32(par3);
                    DecodeOpcode(code[i+1], out ip, out opc, out par1, out par2, out par3, out par4, out par5, out srcLn, out srcFn);
                    if (opc != "SHL")
                        continue;
                    string desc = par1;
                    // search if there's a list with this hash (we have something in the journal)
                    UdilJournalList jlist = Journal.lists.FirstOrDefault(x => x.hash == lstHash);
                    // ok, add to the restart menu
                    if (jlist != null)
                        e.Items.Add(new RestartComboEventArgs.ItemTuple(lstHash, desc));
                }                    
            }

            SetRestartCombo(this, e);
            comboSetup = true;
        }
    }

    /// <summary>
    /// False after construction and Reset until Init starts a run.
    /// </summary>
    public bool IsRunning()
    {
        return !eop;
    }

    public bool IsWaiting()
    {
        return waitInput;
    }

    /// <summary>
    /// Resets state and then marks the run ended with an error; the Journal object is kept.
    /// </summary>
    public void Abort()
    {
        if (ClearVisual != null)
            ClearVisual(this, new EventArgs());
        Reset();
        eop = err = true;
    }

    /// <summary>
    /// Clears the run state but keeps Journal, creating it only when null, so recorded answers
    /// survive into the next Init. eop starts true, so nothing runs until Init clears it, and
    /// runningBatch starts true, so Init begins in replay mode.
    /// </summary>
    void Reset()
    {
        curIp = ipcount = 1;

        waitInput = false;
        err = false;
        errMsg = "";
        eop = true;
        runningBatch = true;
        FullBatchRun = false;
        inActSel = false;
        comboSetup = false;

        cmpVal1 = cmpVal2 = "";

        vars.Clear();
        saveVars.Clear();
        codes.Clear();
        listItems.Clear();
        setVars.Clear();
        expStack.Clear();

        listNo = listIp = stopBatchListHash = -1;

        selQty = 1;

        inList = false;

        curItem = null;
        curListTitle = "";

        if (Journal == null)
            Journal = new UdilJournal();
    }

    /// <summary>
    /// With the default -1, the restart list is built before running. Otherwise stopListHash is
    /// kept only if Journal has a list with that hash, and replay stops there. For example, with
    /// journal records for lists 1 to 3 and the hash of list 3 given, lists 1 and 2 are answered
    /// from the journal, and list 3 is shown with its recorded choices and waits.
    /// </summary>
    public void Init(int stopListHash = -1)
    {
        Reset();            
        eop = false;

        if (stopListHash == -1)
            SetupRestartCombo();

        if (stopListHash != -1)
            if (Journal.lists.FirstOrDefault(x => x.hash == stopListHash) != null)
                stopBatchListHash = stopListHash;

        Run();
    }

    public delegate void SetTitleHandler(object sender, SetTitleEventArgs e);

    public class SetTitleEventArgs : EventArgs
    {
        public string title;

        public SetTitleEventArgs(string _title)
        {
            title = _title;
        }
    }

    public event SetTitleHandler SetTitle;

    public delegate void ShowItemHandler(object sender, ShowItemEventArgs e);

    /// <summary>
    /// updateOnly is true when ReplaySelections restores an edit item, with updateVal holding the
    /// journal value; otherwise the item is being shown anew.
    /// </summary>
    public class ShowItemEventArgs : EventArgs
    {
        public TListItem listItem;
        public bool updateOnly;
        public string updateVal;

        public ShowItemEventArgs(TListItem _listItem, bool _updateOnly, string _updateVal="")
        {
            listItem = _listItem;
            updateOnly = _updateOnly;
            updateVal = _updateVal;
        }
    }

    public event ShowItemHandler ShowItem;

    public delegate void GTVEventHandler(object sender, GTVEventArgs e);

    /// <summary>
    /// Handlers read var, varParent and val, and write back val or err. ProcessOpcode copies err
    /// and, when it is false, val into the variable.
    /// </summary>
    public class GTVEventArgs : EventArgs
    {
        public string var;
        public string varParent;
        public string val;
        public bool err;

        public GTVEventArgs(string _var, string _varParent, string _val, bool _err)
        {
            var = _var;
            varParent = _varParent;
            val = _val;
            err = _err;
        }
    }

    public event GTVEventHandler GTVQuery;

    public delegate void EndListEventHandler(object sender, EndListEventArgs e);

    /// <summary>
    /// type carries the list mode and no the list number.
    /// </summary>
    public class EndListEventArgs : EventArgs
    {
        public string type;
        public int no;

        public EndListEventArgs(string _type, int _no)
        {
            type = _type;
            no = _no;
        }
    }

    public event EndListEventHandler EndList;

    public delegate void SelDescEventHandler(object sender, SelDescEventArgs e);

    /// <summary>
    /// From SEL and SELQ, qty and code are set and desc is empty. From ActOk, qty is 0, code is
    /// empty and desc holds the summary text.
    /// </summary>
    public class SelDescEventArgs : EventArgs
    {
        public int qty;
        public string code;
        public string desc;

        public SelDescEventArgs(int _qty, string _code, string _desc)
        {
            qty = _qty;
            code = _code;
            desc = _desc;
        }
    }

    public event SelDescEventHandler SelDesc;

    public delegate void RestartComboEventHandler(object sender, RestartComboEventArgs e);

    public class RestartComboEventArgs : EventArgs
    {
        public class ItemTuple
        {
            public int hash;
            string desc;

            public ItemTuple(int _hash, string _desc)
            {
                hash = _hash;
                desc = _desc;
            }

            /// <summary>
            /// Returns desc, so any display that shows items through ToString lists titles rather
            /// than hashes.
            /// </summary>
            public override string ToString() {
                return desc;
            }
        }

        public List<ItemTuple> Items;

        public RestartComboEventArgs()
        {
            Items = new List<ItemTuple>();
        }
    }

    public event RestartComboEventHandler SetRestartCombo;

}
