// Stand-in for Janus.Windows.EditControls.UIButton: a Windows Forms button with ImageSize (the size
// the image is drawn in) and the Janus style settings.
using System.Drawing;
using System.Windows.Forms;

namespace Janus.Windows.EditControls
{
    public class UIButton : Button
    {
        private Size _imageSize = new Size(16, 16);

        public UIButton() { TextImageRelation = TextImageRelation.ImageBeforeText; }

        public Size ImageSize
        {
            get { return _imageSize; }
            set { _imageSize = value; SkaliereBild(); }
        }

        public new Image Image
        {
            get { return base.Image; }
            set { base.Image = value; SkaliereBild(); }
        }

        private void SkaliereBild()
        {
            if (base.Image != null && base.Image.Size != _imageSize && _imageSize.Width > 0 && _imageSize.Height > 0)
                base.Image = new Bitmap(base.Image, _imageSize);
        }

        public Janus.Windows.UI.OfficeColorScheme OfficeColorScheme { get; set; }
        public Janus.Windows.UI.VisualStyle VisualStyle { get; set; }
    }
}
