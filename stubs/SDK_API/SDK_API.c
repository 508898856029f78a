/* Stand-in for SDK_API.dll of the South X6 controller: the power switch of its built-in GNSS module
   (GPSPowerOn, GPSPowerOff, GPSPowerState), kept for this process; the module starts switched on.
   Built by SDK_API.targets into libSDK_API.so; Mono finds it for DllImport "SDK_API.dll". */
static int gps_power = 1;
int GPSPowerOn(void) { gps_power = 1; return 1; }
int GPSPowerOff(void) { gps_power = 0; return 1; }
int GPSPowerState(void) { return gps_power; }
