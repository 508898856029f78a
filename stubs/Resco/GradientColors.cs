// Stand-in for the GradientColor classes of each Resco control family: a Resco.Drawing.GradientColor taking that family's FillDirection.
using System.Drawing;
namespace Resco.Controls.AdvancedList
{
    public class GradientColor : Resco.Drawing.GradientColor
    {
        public GradientColor() { }
        public GradientColor(Color startColor, Color endColor) : base(startColor, endColor) { }
        public GradientColor(Color startColor, Color endColor, FillDirection fillDirection) : base(startColor, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor) : base(startColor, middleColor1, middleColor2, endColor) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { SetDirection(fillDirection); }
        public new FillDirection FillDirection { get { return Direction is FillDirection ? (FillDirection)Direction : default(FillDirection); } set { SetDirection(value); } }
    }
}
namespace Resco.Controls.AdvancedTree
{
    public class GradientColor : Resco.Drawing.GradientColor
    {
        public GradientColor() { }
        public GradientColor(Color startColor, Color endColor) : base(startColor, endColor) { }
        public GradientColor(Color startColor, Color endColor, FillDirection fillDirection) : base(startColor, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor) : base(startColor, middleColor1, middleColor2, endColor) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { SetDirection(fillDirection); }
        public new FillDirection FillDirection { get { return Direction is FillDirection ? (FillDirection)Direction : default(FillDirection); } set { SetDirection(value); } }
    }
}
namespace Resco.Controls.DetailView
{
    public class GradientColor : Resco.Drawing.GradientColor
    {
        public GradientColor() { }
        public GradientColor(Color startColor, Color endColor) : base(startColor, endColor) { }
        public GradientColor(Color startColor, Color endColor, FillDirection fillDirection) : base(startColor, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor) : base(startColor, middleColor1, middleColor2, endColor) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { SetDirection(fillDirection); }
        public new FillDirection FillDirection { get { return Direction is FillDirection ? (FillDirection)Direction : default(FillDirection); } set { SetDirection(value); } }
    }
}
namespace Resco.Controls.Keyboard
{
    public class GradientColor : Resco.Drawing.GradientColor
    {
        public GradientColor() { }
        public GradientColor(Color startColor, Color endColor) : base(startColor, endColor) { }
        public GradientColor(Color startColor, Color endColor, FillDirection fillDirection) : base(startColor, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor) : base(startColor, middleColor1, middleColor2, endColor) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { SetDirection(fillDirection); }
        public new FillDirection FillDirection { get { return Direction is FillDirection ? (FillDirection)Direction : default(FillDirection); } set { SetDirection(value); } }
    }
}
namespace Resco.Controls.OutlookControls
{
    public class GradientColor : Resco.Drawing.GradientColor
    {
        public GradientColor() { }
        public GradientColor(Color startColor, Color endColor) : base(startColor, endColor) { }
        public GradientColor(Color startColor, Color endColor, FillDirection fillDirection) : base(startColor, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor) : base(startColor, middleColor1, middleColor2, endColor) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { SetDirection(fillDirection); }
        public new FillDirection FillDirection { get { return Direction is FillDirection ? (FillDirection)Direction : default(FillDirection); } set { SetDirection(value); } }
    }
}
namespace Resco.Controls.ProgressBar
{
    public class GradientColor : Resco.Drawing.GradientColor
    {
        public GradientColor() { }
        public GradientColor(Color startColor, Color endColor) : base(startColor, endColor) { }
        public GradientColor(Color startColor, Color endColor, FillDirection fillDirection) : base(startColor, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor) : base(startColor, middleColor1, middleColor2, endColor) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { SetDirection(fillDirection); }
        public new FillDirection FillDirection { get { return Direction is FillDirection ? (FillDirection)Direction : default(FillDirection); } set { SetDirection(value); } }
    }
}
namespace Resco.Controls.ScrollBar
{
    public class GradientColor : Resco.Drawing.GradientColor
    {
        public GradientColor() { }
        public GradientColor(Color startColor, Color endColor) : base(startColor, endColor) { }
        public GradientColor(Color startColor, Color endColor, FillDirection fillDirection) : base(startColor, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor) : base(startColor, middleColor1, middleColor2, endColor) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor) { SetDirection(fillDirection); }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2, FillDirection fillDirection) : base(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { SetDirection(fillDirection); }
        public new FillDirection FillDirection { get { return Direction is FillDirection ? (FillDirection)Direction : default(FillDirection); } set { SetDirection(value); } }
    }
}
