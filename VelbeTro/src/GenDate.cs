using System;

class GenDate
{
    public static string ToDay()
    {
        DateTime now = DateTime.Now;
        // Yields yyyyMMdd, e.g. 5 March 2024 becomes "20240305"; callers convert this to an
        // integer date.
        string sdt = String.Format("{0:0000}{1:00}{2:00}", now.Year, now.Month, now.Day);
        return sdt;
    }
    /** 
     * Convert the long date to visual string
     * @param dt num date long
     * @return visual date string
     */
    public static string Date_S_V(long dt)
    {
        string sDate = dt.ToString();
        // Shorter numbers cannot hold yyyyMMdd, so an empty string is returned instead of
        // throwing.
        if (sDate.Length < 8) { return ""; }
        int year = Convert.ToInt32(sDate.Substring(0, 4));
        int month = Convert.ToInt32(sDate.Substring(4, 2));
        int day = Convert.ToInt32(sDate.Substring(6, 2));
        return String.Format("{0:00}/{1:00}/{2:0000}", day, month, year);
    }

    /** 
     * Convert the long date to visual date
     * @param dt num date long
     * @return dateTime object
     */
    public static DateTime Date_S_DT(long dt) { return Date_S_DT(dt.ToString()); }

    /**
    * Convert the date string to visual date
    * @param s date string
    * @return dateTime object
    */
    public static DateTime Date_S_DT(string s)
    {
        // Expects at least yyyyMMdd; a shorter string throws, and an invalid day or month makes
        // the DateTime constructor throw.
        int year = Convert.ToInt32(s.Substring(0, 4));
        int month = Convert.ToInt32(s.Substring(4, 2));
        int day = Convert.ToInt32(s.Substring(6, 2));
        DateTime dt = new DateTime(year, month, day);
        return dt;
    }

    /** 
     * Convert the visual date to long date
     * @param p date visual
     * @return num date string
     */
    public static string Date_V_S(string p)
    {
        DateTime dt = new DateTime();
        // Parsing uses the current culture, so the accepted visual format depends on the machine
        // settings.
        dt = Convert.ToDateTime(p);
        string sdt = String.Format("{0:0000}{1:00}{2:00}", dt.Year, dt.Month, dt.Day);
        return sdt;
    }

    /** 
     * Get the current time
     * @return string time (now)
     */
    public static string GetCurrTime()
    {
        DateTime now = DateTime.Now;
        string time = String.Format("{0:00}:{1:00}:{2:00}", now.Hour, now.Minute, now.Second);
        return time;
    }

    public static bool CheckDateVis(string p)
    {
        DateTime dt;
        // Only checks that the text parses under the current culture; the parsed value is
        // discarded.
        return DateTime.TryParse(p, out dt);
    }
}
