// Stand-in for the receiver behind Trimble's SDK mock GNSS driver (Trimble.Ssi.Driver.MockGnss): the position,
// precisions and battery the mock sensor reports, and the RTK corrections its survey got from the caster.
// Set it from the program or a test.
namespace Trimble.Ssi.Mock
{
    public static class MockGnssReceiver
    {
        /// <summary>Degrees.</summary>
        public static double Latitude { get; set; } = 48.1173;
        public static double Longitude { get; set; } = 11.5166667;
        /// <summary>Metres.</summary>
        public static double Height { get; set; } = 545.4;
        public static double HorizontalPrecision { get; set; } = 0.012;
        public static double VerticalPrecision { get; set; } = 0.02;
        public static double Hdop { get; set; } = 0.9;
        public static double Pdop { get; set; } = 1.6;
        public static double Vdop { get; set; } = 1.3;
        public static int Satellites { get; set; } = 9;
        public static int BatteryLevel { get; set; } = 80;
        /// <summary>Number of correction bytes the running RTK survey received from the caster.</summary>
        public static long CorrectionBytes { get; set; }
    }
}
