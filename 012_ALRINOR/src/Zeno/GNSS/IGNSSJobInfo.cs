using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// Represents the interface used to access the GNSS job info of a job manager for a collection. Only used by GNSS worklfows.
    /// </summary>
    interface IGNSSJobInfo
    {
        /// <summary>
        /// Gets/sets the name of the GNSS collection job.
        /// </summary>
        String Name { get; set; }

        /// <summary>
        /// Gets/sets a description of the GNSS collection job.
        /// </summary>
        String Description { get; set; }

        /// <summary>
        /// Gets/sets the creator of the GNSS collection job.
        /// </summary>
        String Creator { get; set; }
    }
}
