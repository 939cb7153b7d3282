/*
 * Holds a year, month, day, hour and minute as separate fields, each with a get/set property. No
 * setter checks ranges, so a value such as month 13 is stored as given. Month through minute are
 * sbyte and limited to -128..127, while year is a short.
 */
namespace TeldaDor
{
/// <summary>
/// FdTimeInfo の概要の説明です。
/// </summary>
public class FdTimeInfo 
{
    /// <summary>
    /// 年
    /// </summary>    
    short year;            
    /// <summary>
    /// 月
    /// </summary>
    sbyte month;            
    /// <summary>
    /// day
    /// </summary>
    sbyte day;
    /// <summary>
    /// 時
    /// </summary>  
    sbyte hour;
    /// <summary>
    /// 分
    /// </summary>  
    sbyte minute;

    /// <summary>
    /// Chains to the five-argument constructor with all values zero.
    /// </summary>
    public FdTimeInfo() : this( 0,0,0,0,0 ) 
    {
    }

    public FdTimeInfo(short year, sbyte month, sbyte day, sbyte hour, sbyte minute ) 
    {
        this.year   = year;
        this.month  = month;
        this.day    = day;
        this.hour   = hour;
        this.minute = minute;
    }

    public short Year 
    {
        get 
        { 
            return year; 
        }
        set 
        { 
            year = value; 
        }
    }

    public sbyte Month 
    {
        get 
        { 
            return month; 
        }
        set 
        { 
            month = value; 
        }
    }        
    
    public sbyte Day 
    {
        get 
        {
         return day;
        }
        set 
        { 
            day = value; 
        }
    }

    public sbyte Hour 
    {
        get 
        { 
            return hour; 
        }
        set
        { 
         hour = value;
        }
    }

    public sbyte Minute 
    {
        get 
        { 
            return minute; 
        }
        set 
        { 
            minute = value; 
        }
    }
}
}
