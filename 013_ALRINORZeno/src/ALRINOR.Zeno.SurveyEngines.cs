/*
 * Declares abstract holders for delegate types used by status-bar and process-status events, plus
 * a table of GNSS device driver identifiers kept both as string constants and as Guid values
 * parsed from them. The abstract classes hold nothing but a protected constructor and nested
 * delegate types, so they only serve to scope those delegates.
 */
using System;

namespace ALRINOR.Zeno
{
    public abstract class SurveyStatusbarEvents
    {
    
        protected SurveyStatusbarEvents()
            : base()
        {
        }
        public delegate void OnStatusbarClosedEventHandler();
    }
    abstract class StatusIndicatorProcessEvents
    {
    
        protected StatusIndicatorProcessEvents()
            : base()
        {
        }
        /// <summary>
        /// This OnProcessCompletedEventHandler and the one in ProcessStatusEvents share a signature
        /// but are distinct delegate types, so one cannot be assigned to the other.
        /// </summary>
        public delegate void OnProcessCompletedEventHandler(bool Success);
        public delegate void OnStatusMessageEventHandler(string Message);
    }
    abstract class ProcessStatusEvents
    {
    
        protected ProcessStatusEvents()
            : base()
        {
        }
        public delegate void OnProcessCompletedEventHandler(bool Success);
    }

}

namespace ALRINOR.Zeno
{
	class AlrinorSurveyDeviceDriverIDs
	{
		internal class GNSS
		{
			public const string c_strGG02 = "{BB787B29-838A-448A-A096-79EB1B45866F}";
			public const string c_strGG03 = "{852B3FBC-6877-4EAE-90C1-6A36485F8833}";
			public const string c_strGS0506 = "{9CFE3188-C33A-412C-A6B7-2EA0F988A681}";
			public const string c_strCS25GNSS = "{A895065E-0014-4412-8FAD-26C5C0A52475}";
			public const string c_strSirfStar = "{4676845E-FBD5-4A92-B3AF-11167AD39AAF}";
			public const string c_strOtherAntenna = "{712BFEA8-9B5A-496E-8CC2-FC1589A796A0}";
		
	        /// <summary>
	        /// Each Guid is parsed from the matching constant when the class is first initialized;
	        /// the fields are static but not readonly, so they can be reassigned at runtime.
	        /// </summary>
	        public static Guid GG02 = new Guid(c_strGG02);
			public static Guid GG03 = new Guid(c_strGG03);
        	public static Guid GS0506 = new Guid(c_strGS0506);
			public static Guid CS25GNSS = new Guid(c_strCS25GNSS);
			public static Guid SirfStar = new Guid(c_strSirfStar);
			public static Guid OtherAntenna = new Guid(c_strOtherAntenna);
		}
	};

} // namespace ALRINOR.Zeno
