/*
 * Connection enums; Isdn110 and Isdn120 alias ISDN110 and ISDN120, values 1 and 2.
 */
namespace ALRINOR.Zeno.Devices
{
    enum DialUpProtocol
    {
        Analog = 0,
        ISDN110 = 1,
        ISDN120 = 2,
        Isdn110 = ISDN110,
        Isdn120 = ISDN120
    }

    enum InternetConnectionType
    {
        DialUp = 0,
        AccessPointName = 1,
        Active = 2
    }
}
