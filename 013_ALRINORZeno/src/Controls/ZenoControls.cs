using System;
using System.Drawing;
using System.Windows.Forms;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Devices;

namespace ALRINOR.Zeno.Controls
{
    // The Zeno form and control set the dialogs and wizard pages are built from: the desktop
    // WinForms controls with the few members the pages set.

    internal class FormEx : Form
    {
    }

    internal class PanelEx : Panel
    {
    }

    internal class TextBoxEx : TextBox
    {
    }

    internal class ListViewEx : ListView
    {
    }

    /// <summary>A picture button: shows DisabledImage instead of Image while disabled.</summary>
    internal class TransparentPictureBox : PictureBox
    {
        private Image m_imgEnabled;
        private Image m_imgDisabled;

        public new Image Image
        {
            get { return m_imgEnabled; }
            set { m_imgEnabled = value; ShowImage(); }
        }

        public Image DisabledImage
        {
            get { return m_imgDisabled; }
            set { m_imgDisabled = value; ShowImage(); }
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            ShowImage();
        }

        private void ShowImage()
        {
            base.Image = (!Enabled && m_imgDisabled != null) ? m_imgDisabled : m_imgEnabled;
        }
    }

    /// <summary>Busy indicator: cycles through AnimationImages every AnimationSpeed ms once started.</summary>
    internal class CircularProgressBar : PictureBox
    {
        private readonly Timer m_timer = new Timer();
        private int m_nFrame;

        public CircularProgressBar()
        {
            m_timer.Tick += delegate
            {
                if (AnimationImages != null && AnimationImages.Length > 0)
                {
                    m_nFrame = (m_nFrame + 1) % AnimationImages.Length;
                    base.Image = AnimationImages[m_nFrame];
                }
            };
        }

        public Bitmap[] AnimationImages { get; set; }

        public int AnimationSpeed
        {
            get { return m_timer.Interval; }
            set { m_timer.Interval = value; }
        }

        public void Start()
        {
            m_nFrame = 0;
            m_timer.Start();
        }

        public void Stop()
        {
            m_timer.Stop();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) m_timer.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>Sky plot control; keeps the obstruction (blocked sky sectors) the page shows and edits.</summary>
    internal class SkyView : Control
    {
        public SkyViewObstruction Obstruction { get; set; }
    }
}
