// Stands in for the C1 controls (C1.C1Report): the report model's enumerations, written from the program's use.
namespace C1.C1Report
{
    public enum FieldAlignEnum
    {
        General, GeneralTop,
        LeftTop, CenterTop, RightTop, JustTop,
        LeftMiddle, CenterMiddle, RightMiddle, JustMiddle,
        LeftBottom, CenterBottom, RightBottom, JustBottom
    }
    public enum CheckBoxEnum { None, CheckBox }
    public enum BarCodeEnum { None, Code39 }
    public enum BorderStyleEnum { Transparent, Solid }
    public enum LineSlantEnum { NoSlant, Slash, Backslash }
    public enum ForcePageBreakEnum { None, After, jbForcePageBreakNone = None }
    public enum AnchorEnum { None }
    /// <summary>How a picture sits in its box; ScaleToFitMaintainAspect fits it keeping its aspect.</summary>
    public enum PictureAlignEnum { LeftTop, ScaleToFitMaintainAspect }
    /// <summary>Clip: natural size; Scale: fit keeping the aspect; Min: fit only when larger.</summary>
    public enum PictureScaleEnum { Clip, Scale, Min }
    public enum PictureShowEnum { jbCurrentPageOnly }
    public enum TextDirectionEnum { Normal }
    public enum OrientationEnum { Default, Portrait, Landscape }
    public enum ColumnLayoutEnum { Down, Across }
    public enum SectionTypeEnum { Detail, Header, Footer, PageHeader, PageFooter }
    public enum FileFormatEnum
    {
        HTML, HTMLPaged, HTMLDrillDown, PDF, RTF, RTFLabels, Excel, OpenXml, TIFF, Text, TextPaged, Metafile, CompressedMetafile
    }
}

namespace C1.Framework
{
    /// <summary>Which dimension of an element follows its container.</summary>
    public enum AutoSizeElement { Width }
}
