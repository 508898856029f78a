// Stand-in for Microsoft.WindowsCE.Forms.InputPanel (the soft keyboard of Windows CE). A desktop has
// no soft input panel; the callers only create one and keep it, so it has no members.
namespace Microsoft.WindowsCE.Forms
{
    public class InputPanel
    {
        public InputPanel()
        {
        }
    }
}
