using System;

namespace ALRINOR.Zeno
{
    /// <summary>
    /// Interface used to load and save driver configurations. 
    /// </summary>
    interface ISurveyDeviceConfiguration
    {
        /// <summary>
        /// Load a configuration from the specified xml file. ConfigData is the identifier of the configuration
        /// </summary>
        /// <param name="ConfigData"> the identifier of the configuration.</param>
        void Load(String ConfigData);
        /// <summary>
        /// Save a configuration to the specified xml file. ConfigData is the identifier of the configuration.
        /// </summary>
        /// <param name="ConfigData">  the identifier of the configuration. </param>
        void Save(String ConfigData);
    }
}
