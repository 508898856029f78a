/*
 * Declares a delegate that reports whether quality limits are exceeded.
 */
namespace ALRINOR.Zeno
{
	internal abstract class QualityGatesInspectorEvents
	{
		protected QualityGatesInspectorEvents()
		{
		}

		public delegate void OnLimitsExceededStateMessageEventHandler(bool bLimitsExceeded);
	}
}
