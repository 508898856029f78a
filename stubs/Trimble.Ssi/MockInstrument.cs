// Stand-in for the instrument behind Trimble's SDK mock total station driver (Trimble.Ssi.Driver.MockTotalStation):
// the angles, slope distance and state the mock sensor reports. Set it from the program or a test.
namespace Trimble.Ssi.Mock
{
    public static class MockInstrument
    {
        /// <summary>Horizontal angle in radians.</summary>
        public static double HorizontalAngle { get; set; } = 1.0;
        /// <summary>Vertical (zenith) angle in radians.</summary>
        public static double VerticalAngle { get; set; } = System.Math.PI / 2;
        /// <summary>Slope distance in metres to the target in view.</summary>
        public static double SlopeDistance { get; set; } = 25.0;
        /// <summary>False: no target in view, searches and measurements fail with NoTargetException.</summary>
        public static bool TargetInView { get; set; } = true;
        public static int BatteryLevel { get; set; } = 80;
        public static double TiltTrunnion { get; set; }
        public static double TiltSighting { get; set; }
        /// <summary>Time a measurement takes, in milliseconds.</summary>
        public static int MeasureTimeMs { get; set; } = 200;
    }
}
