/*
 * Small enums for display options: object corner positions, ring position, text format, gradient
 * kind, orientation, and circular gauge shape and label placement. CircularGaugeLabelOrientation
 * sets how CircularScaleLabelsView turns each label.
 */
using HMI.Core;
using HMI.Views;
using System.Drawing.Drawing2D;
using HMI.DataHandling;

namespace HMI.Utils
{
    public enum ObjectPosition
    {
        Left_Bottom,
        Right_Top
    }

    public enum RingPosition
    {
		Outer,
		Middle,
		Inner
    }

    public enum TextFormat
    {
        None,
        Number,
        AllCaps
    }

	public enum GradientType
	{
		None,
		Linear,
		Radial,
		Angular
	}

    public enum Orientation
    {
        Horizontal,
        Vertical
    }
    
    public enum CircularGaugeShape
    {
        Circle,
        Pie
    }

    public enum CircularGaugeLabelPosition
    {
        Inside,
        Outside
    }

    public enum CircularGaugeLabelOrientation
    {
        Horizontal,
        Tangent,
        Radial
    }
}
