/*
 * Holds the brush and line settings used to paint a view: a solid color or a gradient color array
 * with its type, start point, optional end point and angle, plus line cap, join and width. Colors
 * are given directly or unpacked from a CoreValueColor, whose packed ARGB integers become Color
 * values and whose gradient end, when present, yields the angle between the two points.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
    /// <summary>
    /// Class for handling the painting for a view.
    /// </summary>
    public class Paint
    {
        #region Field Declarations
        /// <summary>
        /// Last color source given to SetColor; a null source leaves it as it was.
        /// </summary>
        public CoreValueColor paintColor;
        #endregion

        #region Properties

        public Color Color 
        { 
            get; set; 
        }

        public Color[] Gradient
        {
            get; set; 
        }

        public GradientType GradientType
        {
            get; set; 
        }

        public PointF StartPoint
        {
            get; set; 
        }

        public PointF EndPoint
        {
            get; set; 
        }

        public float Angle
        {
            get; set; 
        }

        public LineCap LineCap
        {
            get; set; 
        }

        public LineJoin LineJoin
        {
            get; set; 
        }

        public float LineWidth
        {
            get; set; 
        }

        /// <summary>
        /// Depends only on Gradient being non-null; SetColor with a solid color sets Color but
        /// leaves Gradient as it was.
        /// </summary>
        public bool IsGradient
        {
            get
            {
                return Gradient != null;
            }
        }
        #endregion

        #region Constructors
        private const double Rad2Deg = 180.0 / Math.PI;
        public Paint()
        {
            InitializeLineProperties();
        }

        public Paint(Color color)
        {
            Color = color;
            Gradient = null;
            InitializeLineProperties();
        }

        public Paint(Color[] gradient)
        {
            Gradient = gradient;
            InitializeLineProperties();
        }

        public Paint(CoreValueColor coreValueColor)
        {
            SetColor(coreValueColor);
            InitializeLineProperties();
        }
        #endregion
        #region Support functions

        /// <summary>
        /// Defaults shared by every constructor: flat caps, mitred joins and a width of one.
        /// </summary>
        protected void InitializeLineProperties()
        {
            LineCap = LineCap.Flat;
            LineJoin = LineJoin.Miter;
            LineWidth = 1.0f;
        }

        public void SetColor(CoreValueColor coreValueColor)
        {
            if (coreValueColor == null) return;

            paintColor = coreValueColor;
            if (coreValueColor.IsGradient == true)
            {
                GradientType = coreValueColor.GradientType;
                Gradient = MakeGradient(coreValueColor);
            }
            else
            {
                Color = MakeColorFromInt(coreValueColor.SolidColor);
            }
        }

        /// <summary>
        /// StartPoint is always set, while Angle and EndPoint are set only when the source has an
        /// end point and otherwise keep earlier values.
        /// </summary>
        protected Color[] MakeGradient(CoreValueColor coreValueColor)
        {
            Color[] grad = MakeColorArrayFromInts(coreValueColor.GradientColors);

            StartPoint = new PointF(coreValueColor.GradientStart[0], coreValueColor.GradientStart[1]);
            // Only a linear gradient has an end point, and so an angle.
            if (coreValueColor.GradientEnd == null)
                return grad;

            // The end is passed as the first pair, so the angle runs from end to start with y
            // reversed: start (0,0) and end (10,0) give Atan2(0, -10), which is 180.
            Angle = CalculateAngle(coreValueColor.GradientEnd[0], coreValueColor.GradientEnd[1],
                coreValueColor.GradientStart[0], coreValueColor.GradientStart[1]);

            // Horizontal results turn half a circle: 180 becomes 360 and 0 becomes 180, so the
            // example above ends at 360.
            if (Angle == 180 || Angle == 0)
            {
                Angle += 180;
            }

            EndPoint = new PointF(coreValueColor.GradientEnd[0], coreValueColor.GradientEnd[1]);
            return grad;
        }

        /// <summary>
        /// Splits a packed 0xAARRGGBB integer into bytes; the long alpha mask widens the int with
        /// its sign, so a set top bit still yields 0 to 255, as 0x80FF0000 gives alpha 128 and red
        /// 255.
        /// </summary>
        public static Color MakeColorFromInt(int color)
        {
            float a = (color & 0xFF000000L) >> 24;
            float r = (color & 0x00FF0000) >> 16;
            float g = (color & 0x0000FF00) >> 8;
            float b = color & 0x000000FF;
            Color result = Color.FromArgb((int)a, (int)r, (int)g, (int)b);
            return result;
        }

        public static Color[] MakeColorArrayFromInts(int[] colors)
        {
            Color[] result = new Color[colors.Length];
            for (int colorIndex = 0; colorIndex < colors.Length; ++colorIndex)
            {
                result[colorIndex] = MakeColorFromInt(colors[colorIndex]);
            }
            return result;
        }

        /// <summary>
        /// Result lies between -180 and 180 degrees.
        /// </summary>
        static float CalculateAngle(float startX, float startY, float endX, float endY)
        {
            return (float)(Math.Atan2(
                (startY - endY),
                (endX - startX)) * Rad2Deg);
        }


        #endregion
        public void Dispose()
        {
        }
    }
} // namespace HMI.Views
