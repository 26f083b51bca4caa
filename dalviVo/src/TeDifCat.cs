namespace dalviVo;

// Dif Core List Functions

public class TeDifCat
{
    public string desc;
}

public class TtDifCat : Dictionary<int, TeDifCat> { }
