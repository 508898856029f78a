namespace ALRINOR.Zeno{
    /// <summary>
    /// This interface is used to access the quality gates inspector. It is implemented in all connected device drivers(TPS and GNSS).
    /// </summary>
    interface IInspectQualityGates
    {
        /// <summary>
        /// Gets/sets QualityGatesInspector.
        /// </summary>
        IQualityGatesInspector QualityGatesInspector { get; set; }
    }
}
