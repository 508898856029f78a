/* Stand-in for CS20DistoProc.dll, the driver of the laser distance meter built into the CS20
 * controller. Mono's dllmap (CS20Disto.exe.config) points the program's DllImport here.
 * The stand-in laser reports the distance it is set to:
 *   CS20DISTO_DISTANZ  slope distance in metres (default 0), CS20DISTO_NEIGUNG  inclination,
 *   CS20DISTO_FEHLER   error code the measurement returns (default 0 = OK),
 *   CS20DISTO_OFFSETS  "front;back;pole" EDM offsets in metres (default 0;0;0). */
#include <stdlib.h>
#include <stdio.h>

static double wert(const char *name)
{
    const char *s = getenv(name);
    return s ? atof(s) : 0.0;
}

int CS20Disto_switchLaser(int bOn)
{
    (void)bOn;
    return 0;
}

int CS20Disto_doMeasure(double *dSlopeDistance, double *dInclination)
{
    int fehler = (int)wert("CS20DISTO_FEHLER");
    if (fehler != 0) return fehler;
    *dSlopeDistance = wert("CS20DISTO_DISTANZ");
    *dInclination = wert("CS20DISTO_NEIGUNG");
    return 0;
}

int CS20Disto_getDistoEDMOffsets(double *dFromFront, double *dFromBack, double *dFromPole)
{
    const char *s = getenv("CS20DISTO_OFFSETS");
    *dFromFront = *dFromBack = *dFromPole = 0.0;
    if (s) sscanf(s, "%lf;%lf;%lf", dFromFront, dFromBack, dFromPole);
    return 0;
}

int CS20Disto_getDistoPoleHandOffsets(double *dLeftHandOffset, double *dRightHandOffset)
{
    *dLeftHandOffset = *dRightHandOffset = 0.0;
    return 0;
}
