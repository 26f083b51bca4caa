/*
 * Maps integer keys to pairs of strings ip and e4, set together by the constructor.
 */
namespace dalviVo;

// Switch Core List Functions

public class TeIp2e4
{
    public string ip, e4;

    public TeIp2e4(string i, string e)
    {
        ip = i;
        e4 = e;
    }
}

public class TtIp2e4 : Dictionary<int, TeIp2e4> { }
