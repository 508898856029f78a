/*
 * Builds a two-page internet correction wizard and picks its first page by whether the realtime
 * data server manager already holds servers: with servers it opens on the server list page,
 * otherwise on the server details page, and the data format page always follows.
 */
using ALRINOR.Zeno.Wizards.RTKServers;
using ALRINOR.Zeno.Wizards.RTKCorrection;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;

namespace ALRINOR.Zeno.Wizards.Internet
{
    internal class InternetWizard : Wizard
    {
        public InternetWizard()
        {
            RealtimeDataServerManager pServerManager = GNSSMeasurementEngine.RealtimeDataServerManager;
            if (pServerManager.Count > 0)
                Pages = new IWizardPage[]{   
                    new RTKServersWizardPage(),
                    new RTKDataFormatWizardPage()
                    };
            else
                Pages = new IWizardPage[] {
                    new RTKServerDetailsWizardPage(),
                    new RTKDataFormatWizardPage()
                    };
        }
    }
}
