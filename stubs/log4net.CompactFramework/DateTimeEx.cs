// Stand-in for log4net.Core.DateTimeEx of log4net's Compact Framework build (the served desktop log4net has none).
using System;

namespace log4net.Core
{
    /// <summary>
    /// Stand-in for DateTimeEx of the Compact Framework build of log4net (the served desktop
    /// build has none): the current local time that the port logs stamp their traffic with.
    /// </summary>
    public static class DateTimeEx
    {
        public static DateTime Now { get { return DateTime.Now; } }
    }
}
