/* Stand-in for Wit2450Driver.dll, the driver of the 2.4 GHz radio in the Alrinor CS10/CS15
 * controllers. Only the calls 008 makes: the radio is switched on and off, takes a mode and a
 * channel (0..15) and answers like the driver (0 = OK, 1 = no response, 4 = invalid parameter).
 * The data itself runs over the serial line (COM2), which socat provides here.
 * Mono reaches these functions through the dllmap in Wit2450Driver.targets. */
enum {
    RADIO2450_OK = 0,
    RADIO2450_NO_RESPONSE = 1,
    RADIO2450_INVALID_PARAM = 4
};

#define RADIO2450_CHANNEL_MAX 15
#define RADIO_MODE_MAX 2   /* REMOTE, BASE, WithoutHandshakingCS */

static int radio_on;
static unsigned int radio_channel;
static int radio_mode;

int SwitchOnRadio2450(unsigned int timeout)
{
    (void)timeout;
    radio_on = 1;
    return RADIO2450_OK;
}

int SwitchOffRadio2450(void)
{
    if (!radio_on)
        return RADIO2450_NO_RESPONSE;
    radio_on = 0;
    return RADIO2450_OK;
}

int SetRadioMode(int mode)
{
    if (!radio_on)
        return RADIO2450_NO_RESPONSE;
    if (mode < 0 || mode > RADIO_MODE_MAX)
        return RADIO2450_INVALID_PARAM;
    radio_mode = mode;
    return RADIO2450_OK;
}

int SetChannelRadio2450(unsigned int channel)
{
    if (!radio_on)
        return RADIO2450_NO_RESPONSE;
    if (channel > RADIO2450_CHANNEL_MAX)
        return RADIO2450_INVALID_PARAM;
    radio_channel = channel;
    return RADIO2450_OK;
}
