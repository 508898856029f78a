namespace ALRINOR.Zeno.GNSS
{
    /// <summary>The creatable class of the GNSS survey engine (as its callers create it: New GNSSSurveyEngineClass()).</summary>
    public class GNSSSurveyEngineClass : GNSSSurveyEngine
    {
    }
}
