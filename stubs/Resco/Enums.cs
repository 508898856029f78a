// Stand-in for the enumerations of the Resco MobileForms controls: the values the project names.
// Directions that name a top/bottom/down/vertical sense paint vertically, all others horizontally.
namespace Resco.Controls
{
    public enum RescoBorderStyle { Normal, Bevel, Classic3D, FixedSimple, FixedSingle, FixedSingle3D, FixedThick, Flat, FlatCurved, FlatRaised, FlatStandard, FlatWithoutClientEdge, Line, None, Office2007, Pixels1, Raised, Rectangle, RoundEdge, Rounded, RoundedCorners, Shadow, Simple, Single, SingleFixed3D, SingleFlat, SingleLine, Solid, Solid3D, Sunken, System, Thin }
}
namespace Resco.Controls.AdvancedList
{
    public enum Alignment { MiddleCenter, BottomRight, MiddleLeft, MiddleRight, TopCenter, TopLeft, TopRight }
    public enum BorderType { Highlight, Sunken, Underline }
    public enum FillDirection { Horizontal, Vertical }
}
namespace Resco.Controls.CommonControls
{
    public enum Alignment { MiddleCenter, BottomCenter, MiddleLeft, MiddleRight }
    public enum ToolbarDockType { Right, Bottom }
    public enum ToolbarItemBehaviorType { Checkable, NotSupported, Pushable }
    public enum ToolbarItemSizeType { Custom, Fixed }
}
namespace Resco.Controls.DetailView
{
    public enum FillDirection { Horizontal, BottomToTop, ExtendedHorizontal, Fill_To_Left, ForwardDiagonal, FromTopToBottom, LeftRight, LeftToRight, RightToLeft, ToBottom, ToLeft, ToRight, Top, TopDown, TopToBottom, Vertical, VerticalLinear }
    public enum ItemBorder { Default, Bevel, Bottom, BottomLine, Box, Box3D, Custom, Dotted, Empty, Flat, FullLine, IndentedLine, None, RaisedEdge, Recessed, Rect, Shadow, Single, Top }
    public enum RescoComboBoxStyle { DropDown, DropDownList, List, Popup, ReadOnly }
    public enum RescoItemStyle { LabelLeft, LabeledTextBox, SystemFont, OneLine, DefaultOneTouch, ActiveButton, AddRemove, Alone, Bevel, Button, Default, Edit, Gradient, Header, HeaderItem, Label, LabelRightOfControl, LabelTop, Line, Link, None, Normal, Numeric, NumericUpDown, Outlook, OutlookGroup, Paint, Raised, ReadOnly, Rule, Smart, Standard, TextBox, Toolbar }
    public enum RescoPageStyle { None, Bottom, Buttons, Label, Outlook, PageStyleYukon_Top_Left, PageTabs, PageerTabs, Pages, PressedGradientColor, TabLike, Tabs, TabsPager, Tabstrip, TextOnly, Top, TopArrows, TouchScreen }
    public enum RescoPagesLocation { Bottom, Top, Left, TopLeft }   // 1 is the top edge, as the program sets it
    [System.Flags] public enum RoundedCornerStyles { None = 0, TopLeft = 1, TopRight = 2, BottomLeft = 4, BottomRight = 8 }
    public enum VerticalAlignment { Center, Bottom, CenterMiddle, Centered, Middle, Near, Stretch, Stretched, Top }
}
namespace Resco.Controls.Keyboard
{
    public enum Alignment { MiddleCenter }
    public enum FillDirection { ForwardDiagonal }
    public enum SkinType { Complete, True }
}
namespace Resco.Controls.NumericUpDown
{
    public enum UpDownAlignment { Right, Left, Vertical, VistaCalculator }
}
namespace Resco.Controls.OutlookControls
{
    public enum Alignment { Center, BottomCenter, BottomLeft, BottomRight, CenterCenter, CenterRight, Far, LeftCenter, Middle, MiddleCenter, MiddleLeft, MiddleRight, Middle_Left, Middle_Right, Near, OppositeOfText, PutInCenter, TopCenter, TopLeft, TopRight }
    public enum FillDirection { Horizontal, BackwardDiagonal, BottomToTop, Diagonal, Diagonal2, Down, Fill_From_Left, Fill_To_Top, ForwardDiagonal, HorizontalLinear, LeftRight, LeftToRight, ToBottom, ToCenter, ToDown, ToLeft, ToRight, TopBottom, TopDown, TopToBottom, TopToButtom, UpToDown, Vertical, VerticalLeft, VerticalLeftColor1, VerticalLinear }
}
namespace Resco.Controls.ProgressBar
{
    public enum FillDirection { Horizontal, Center, Fill_To_Top, ForwardDiagonal, LeftToRight, ToBottom, Vertical }
    public enum ProgressBarBarStyle { Normal, Blocks, Marquee, Segmented }
    public enum ProgressBarBorderStyle { None }
    public enum ProgressBarMarqueeStyle { Squares }
}
namespace Resco.Controls.ScrollBar
{
    public enum FillDirection { ToCenter, TopToBottom, Vertical }
    public enum ScrollBarArrowButtonsLayout { Diagonal, Layout1 }
    public enum ScrollBarBorderStyle { None, Bump }
    public enum ScrollBarTrackClickBehavior { JumpToLocation, Smooth }
}
namespace Resco.Controls.SmartGrid
{
    public enum Alignment { Center, BottomCenter, BottomLeft, BottomRight, Left, MiddleCenter, MiddleLeft, Near, TopCenter, TopLeft }
    public enum AutoSizeColumnMode { None, All, AllCells, Auto, Data, DisplayedCells, DisplayedCells_EnsureHeader, Enable, Fill, Header, HeaderCells, HeaderText, Header_Data, RowCells, ToCells, ToHeader }
    public enum CellEditType { AllwaysClick, CheckBox, CheckBoxes, Expanded, TextBox }
    public enum EditMode { AllwaysEdit, ClickMode, Edit, LeftMouseBtn, OnEnter, OneClick, ReadOnly, SingleClick, Tap }
    public enum ImagePosition { Center, CenterLeft, Far, ImageOnly }
}
