// Stand-in for GSMessagebox.GsMessageBox (GSMessagebox library, not served): shows a Windows Forms
// message box. Every text shown is kept in Meldungen. When Antworten holds answers (as a test or a
// scripted run sets them), the next one is returned instead of showing the box; when it is empty,
// the default button's answer is returned without showing the box. The class stands in the global
// namespace: the callers name it GsMessageBox, which in Visual Basic would otherwise find the
// namespace GSMessagebox (names ignore case) instead of the class.
using System.Collections.Generic;
using System.Windows.Forms;

public static class GsMessageBox
{
    public static readonly List<string> Meldungen = new List<string>();
    public static Queue<DialogResult> Antworten;

    public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
    {
        return Show(text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
    }

    public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
    {
        lock (Meldungen) Meldungen.Add(text);
        if (Antworten == null)
            return MessageBox.Show(text, caption, buttons, icon, defaultButton);
        lock (Antworten)
            if (Antworten.Count > 0) return Antworten.Dequeue();
        return Standardantwort(buttons, defaultButton);
    }

    private static DialogResult Standardantwort(MessageBoxButtons buttons, MessageBoxDefaultButton defaultButton)
    {
        DialogResult[] möglich;
        switch (buttons)
        {
            case MessageBoxButtons.OKCancel: möglich = new[] { DialogResult.OK, DialogResult.Cancel }; break;
            case MessageBoxButtons.YesNo: möglich = new[] { DialogResult.Yes, DialogResult.No }; break;
            case MessageBoxButtons.YesNoCancel: möglich = new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel }; break;
            case MessageBoxButtons.RetryCancel: möglich = new[] { DialogResult.Retry, DialogResult.Cancel }; break;
            case MessageBoxButtons.AbortRetryIgnore: möglich = new[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore }; break;
            default: möglich = new[] { DialogResult.OK }; break;
        }
        int i = defaultButton == MessageBoxDefaultButton.Button3 ? 2 : defaultButton == MessageBoxDefaultButton.Button2 ? 1 : 0;
        return möglich[i < möglich.Length ? i : 0];
    }
}
