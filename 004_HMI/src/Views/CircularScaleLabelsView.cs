/*
 * Draws the number labels around a circular gauge scale. UpdateMember copies named settings into
 * fields, and it recomputes the start, end and sweep angles whenever rotation or sweep change. On
 * the first BeforeDraw, BuildLabels spreads the labels evenly across the sweep, formats each value
 * and stores its anchor, offset and rotation in LabelPointList. Draw then replays that list on
 * every frame, moving and turning the Graphics for each label. UpdateView also widens the layer
 * border of this view and its parents so labels placed outside the circle still fit.
 */
using System;
using System.Drawing;
using System.Collections.Generic;

using HMI.Utils;
using HMI.Core;

namespace HMI.Views
{
    internal class CircularScaleLabelsView : TextView
    {
        /// <summary>
        /// One prepared label: its text, its anchor point on the circle, the offset that places the
        /// text box relative to that anchor, and its rotation in degrees.
        /// </summary>
        protected class LabelPoint
        {
            public string labelStr;
            public float centerX;
            public float centerY;
            public float offsetX;
            public float offsetY;
            public float rotation;

            public LabelPoint(string labelStr, float centerX, float centerY, float offsetX, float offsetY, float rotation)
            {
                this.labelStr = labelStr;
                this.centerX = centerX;
                this.centerY = centerY;
                this.offsetX = offsetX;
                this.offsetY = offsetY;
                this.rotation = rotation;
            }

            public void Dispose()
            {

            }
        }

        /// <summary>
        /// Settings copied in by UpdateMember. The angle fields are in degrees, and
        /// CalculateBaseAngles derives them together with their radian twins.
        /// </summary>
        protected int numLabels;
        protected double minValue;
        protected double maxValue;
        protected float startAngle;
        protected float endAngle;
        protected float rotationAngle;
        protected float sweepAngle;
        protected float startAngleRadians;
        protected float endAngleRadians;
        protected float sweepAngleRadians;
        protected float labelRadius;
        protected float labelOffset;
        protected bool reverseScaleDirection;
        protected CircularGaugeLabelOrientation labelOrientation;

        /// <summary>
        /// Filled once by BuildLabels and read by DrawLabels on every draw.
        /// </summary>
        private List<LabelPoint> LabelPointList;
        private bool ListBuilt;

        public CircularScaleLabelsView(CoreStruct coreStruct, DisplayObjectView theParentView = null) : base (coreStruct, theParentView)
        {   
          // The list is always null at this point, so a new one is created.
          if (this.LabelPointList == null)
            {
                this.LabelPointList = new List<LabelPoint>();
            }
        }

        public override void UpdateMember(CoreObject member)
        {
            // The base view handles its own members first; names this switch does not list are
            // ignored here.
            base.UpdateMember(member);
            try
            {
                switch (member.Name)
                {
                    case "NumLabels":
                        // NumLabels counts the gaps, so one more label is drawn. For example, 4
                        // gives 5 labels, at 0, 25, 50, 75 and 100 on a 0 to 100 range.
                        this.numLabels = ((CoreValue)member).ValueAsInt() + 1;
                        break;
                    case "MinValue":
                        this.minValue = ((CoreValue)member).ValueAsDouble();
                        break;
                    case "MaxValue":
                        this.maxValue = ((CoreValue)member).ValueAsDouble();
                        break;
                    case "ReverseScaleDirection":
                        this.reverseScaleDirection = ((CoreValue)member).ValueAsBool();
                        break;
                    case "LabelOrientation":
                        this.labelOrientation = Enums.ParseCircularGaugeLabelRotation(((CoreValue)member).ValueAsString());
                        break;
                    case "LabelOffset":
                        this.labelOffset = ((CoreValue)member).ValueAsFloat();
                        break;
                    case "RotationAngle":
                        this.rotationAngle = ((CoreValue)member).ValueAsFloat();
                        // The start, end and radian angles depend on both rotation and sweep, so a
                        // change to either one recomputes them.
                        CalculateBaseAngles();
                        break;
                    case "SweepAngle":
                        this.sweepAngle = ((CoreValue)member).ValueAsFloat();
                        CalculateBaseAngles();
                        break;
                    case "Radius":
                        this.labelRadius = ((CoreValue)member).ValueAsFloat();
                        break;
                }
            } 
            catch (Exception)
            {
                // A failed conversion ends up here, and the field keeps its old value.
                Trace.Debug("Error in UpdateMember() for CircularScaleLabelsView");
            }
        }

        /// <summary>
        /// The end angle is start plus sweep and can pass 360: a start of 135 with a sweep of 270
        /// gives an end of 405 degrees.
        /// </summary>
        private void CalculateBaseAngles()
        {
            this.startAngle           = (float)(Util.CalculateStartAngleFromSweepAndRotation(this.rotationAngle, this.sweepAngle));
            this.startAngleRadians   = Util.DegreesToRadians(this.startAngle);
            this.endAngle       = this.startAngle + this.sweepAngle;
            this.endAngleRadians = Util.DegreesToRadians(this.endAngle);
            this.sweepAngleRadians  = Util.DegreesToRadians(this.sweepAngle);
        }

        public override void UpdateView()
        {
            ExtendLayerBorderSize();
            base.UpdateView();
        }

        /// <summary>
        /// The border is the label distance from the center, minus half the width, plus 20, with 20
        /// as the floor. A radius of 110 percent, an offset of 10 and a width of 200 give 110 + 10
        /// - 100 + 20 = 40. The value is set on this view and on each DisplayObjectView up the
        /// parentView chain, stopping when a view has no parent.
        /// </summary>
        private void ExtendLayerBorderSize()
        {
            // Extend layer border so there's room for text
            int layerBorderSize = (int)Math.Max(((this.labelRadius/100) * (this.width/2)) + this.labelOffset - (this.width/2) + 20, 20);
            CoreObjectView theView = this;

            while (theView != null) 
                { if (theView as DisplayObjectView != null) 
                    { 
                        DisplayObjectView dov = (DisplayObjectView)theView;
                        dov.LayerBorderSizeValue = layerBorderSize;
                        theView = dov.parentView;
                    } 
                }
        }
        
        public override void BeforeDraw(Graphics context)
        {
            base.BeforeDraw(context);
            // UpdateView runs on every BeforeDraw, so the layer border follows the current radius
            // and offset.
            UpdateView();
            
            if (this.LabelPointList == null)
            {
                this.LabelPointList = new List<LabelPoint>();
            }
            // The list of labels and positions only need to be built once, 
            // and can't be built until after updates
            if (!ListBuilt)
            {
                // ListBuilt is set before building and is never cleared in this class. The labels
                // therefore keep the angles, values and font measurements in effect at the first
                // draw.
                ListBuilt = true;
                BuildLabels();
            }
        }

        public override void Draw(Graphics context)
        {
            if (!this.isVisible) { return; }
            Trace.Debug("*** Draw CircularScaleLabelsView");

            DrawLabels(context);
        }

        /// <summary>
        /// Formats the value with the view's decimal digits and grouping setting, measures it in
        /// the current font, and returns a box of that size at the origin. The text itself comes
        /// back through the out parameter.
        /// </summary>
        protected RectangleF GetLabelDimensions(double value, out string textToDisplay)
		{
            //Label text
            textToDisplay = Util.FormatNumber(value, this.decimalDigits, this.enableDigitGrouping);

            //Label size
            SizeF labelSize = MeasureString(textToDisplay, this.font);
            
            RectangleF rect = new RectangleF(new PointF(0, 0), labelSize);

			return rect;
		}

        protected void BuildLabels()
        {
            double range = this.maxValue - this.minValue;
            float cx = this.width / 2;
            float cy = this.height / 2;

            // labelRadius is a percent of half the width, with labelOffset added on top. A radius
            // of 80 on a width of 200 with an offset of 10 puts the labels 90 from the center.
            float distanceFromCenter = ((this.labelRadius / 100) * (this.width / 2)) + labelOffset;

            //Build list of label texts and positions
            for (int i = 0; i < this.numLabels; i++)
            {
                //Label position
                double value = (i) / (double)(this.numLabels - 1);
                // value is the label's fraction of the range. Reversing flips only the angle, so
                // with ReverseScaleDirection the minValue label sits at the end of the sweep.
                float normalizedNumLabels = (float)value;

                if (this.reverseScaleDirection)
                {
					normalizedNumLabels = 1f - normalizedNumLabels;
                }

                //Label location
                float location = this.startAngleRadians + (normalizedNumLabels * this.sweepAngleRadians);
                // A single subtraction of 2π brings an angle past a full turn back below 2π for
                // the quadrant test in the Radial case, as long as the angle was under 4π.
                if (location > (float)(2 * Math.PI))
                {
                    location -= (float)(2 * Math.PI);
                }

                // The printed value always rises from minValue as i grows, whatever the direction.
                double labelValue = this.minValue + (value * range);

                //Create line segments
                string labelStr;
                RectangleF labelRect = GetLabelDimensions(labelValue, out labelStr);
                float cellCenterX = 0;
                float cellCenterY = 0;
                float offsetX = 0;
                float offsetY = 0;
                float rotationInDegrees = 0;

                //Position path around circle
                cellCenterX = cx + (float)(Math.Cos(location) * distanceFromCenter);
                // In Graphics the y axis grows downward, so increasing angles run clockwise on
                // screen.
                cellCenterY = cy + (float)(Math.Sin(location) * distanceFromCenter);

                //for angles greater than or equal to 90 degrees (PI/2 radians) and smaller 
                //than 270 degrees (3 * PI / 2 radians), rotate by 180 degrees (pi radians)
                //to prevent characters from being rendered upside down.
                switch(this.labelOrientation)
                {
                    case CircularGaugeLabelOrientation.Radial:
                        // rotationInDegrees holds radians until the LabelPoint is created. A
                        // flipped label is shifted by its full width, so in both branches the text
                        // lies outward from the anchor: it ends at the anchor when flipped and
                        // starts there otherwise.
                        if (location >= (float)(1 * Math.PI / 2) && location < (float)(3 * Math.PI / 2))
                        {
                            rotationInDegrees = location + (float)Math.PI;
                            offsetX = labelRect.Width;
                        }
                        else
                        {
                            offsetX = 0;
                            rotationInDegrees = location;
                        }

                        offsetY = labelRect.Height / 2;
                        break;

                    // Tangent turns the text a quarter turn past the radius so it runs along the
                    // circle, centered on the anchor.
                    case CircularGaugeLabelOrientation.Tangent:
                        offsetX = labelRect.Width / 2;
                        offsetY = labelRect.Height / 2;
                        rotationInDegrees = location + (float)(Math.PI / 2);
                        break;

                    // Horizontal, and any other value, leaves the text upright and centered on the
                    // anchor.
                    case CircularGaugeLabelOrientation.Horizontal:
                    default:
                        offsetX = labelRect.Width / 2;
                        offsetY = labelRect.Height / 2;
                        break;
                }
                
                // Radians become degrees here, the unit that Graphics.RotateTransform expects.
                LabelPointList.Add(new LabelPoint(labelStr, cellCenterX, cellCenterY, offsetX, offsetY, rotationInDegrees * 180 / (float)Math.PI));
            }
        }

        protected void DrawLabels(Graphics context)
        {
            for (int i= 0; i < this.LabelPointList.Count; i++)
            {
                DrawLabelPath(context, LabelPointList[i]);
            }
        }
        

        /// <summary>
        /// Moves the origin to the anchor, rotates it, then pulls back by the offset so the text
        /// box lands in place relative to the anchor. The Graphics state is pushed before and
        /// popped after, so the transforms do not carry over to the next label. Nothing is drawn
        /// while fillPaint is null.
        /// </summary>
        protected void DrawLabelPath(Graphics context, LabelPoint labelPoint)
		{
			if (this.fillPaint != null) 
			{
				this.savedStates.Push(context.Save());

                context.TranslateTransform(labelPoint.centerX, labelPoint.centerY);
                context.RotateTransform(labelPoint.rotation);
                context.TranslateTransform(-labelPoint.offsetX, -labelPoint.offsetY);

				this.ApplyColorToPaint(this.fillColor, out this.fillPaint);

                // The box is twice the offsets, which for Horizontal and Tangent equals the
                // measured label size.
                RectangleF labelRect = new RectangleF(0, 0, labelPoint.offsetX * 2, labelPoint.offsetY * 2);                
                context.DrawString(labelPoint.labelStr, this.font, this.fillPaint, labelRect);

				context.Restore(this.savedStates.Pop());
			}
		}

        public override void Dispose()
        {
            // Each label point's Dispose is called, from the last to the first, before the base
            // view's Dispose.
            for (int i= this.LabelPointList.Count - 1; i >= 0 ; i--)
            {
                LabelPoint theLabelPoint = LabelPointList[i];
                theLabelPoint.Dispose();
                theLabelPoint = null;
            }
           
            base.Dispose();
        }
    }
}
