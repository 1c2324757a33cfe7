/*
 * Holds the settings shared by gauge parts: a Min/Max range, the bound variable, label, scale and
 * clip flags, and the structs that ScalePath and LabelsPath point to. UpdateMember fills these
 * fields one at a time as named members arrive. Two helpers convert between a value and its place
 * in the range. After the base sets up children, UpdateElementLayouts runs as an overridable hook,
 * which is empty here. Small helpers turn sizes and alignments into layout strings, and Dispose
 * clears the struct references before base disposal.
 */
using System;
using System.Drawing.Drawing2D;
using HMI.Core;
using HMI.Layouts;
using HMI.Utils;

namespace HMI.Views
{
    internal class GaugePartView : GroupView
    {
        /// <summary>
        /// Range used by both percent conversions; each bound stays 0 until its Max or Min member
        /// arrives, which leaves the range empty.
        /// </summary>
        protected double maxValue;
        protected double minValue;
        protected CoreValue variable;
        protected bool showLabels;
        protected bool showScale;
        protected bool isClipMode;

        protected CoreStruct coreScale;
        protected CoreStruct coreLabels;

        public GaugePartView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }

        protected override void Initialize()
        {
            base.Initialize();
        }

        public override void UpdateMember(CoreObject member)
        {
            // Base handling runs first; the switch only fills this class's own fields by member
            // name.
            base.UpdateMember(member);

            //setting values from UIComponent
            try
            {
				// A member of an unexpected type fails its cast and lands in the catch, so that
				// field keeps its earlier value; names not listed are ignored.
				switch (member.Name)
				{
                    case "Max":
                        maxValue = ((CoreValue)member).ValueAsDouble();
                        break;
                    case "Min":
                        minValue = ((CoreValue)member).ValueAsDouble();
                        break;
                    case "Variable":
                        // An unresolved @Var: reference holds no number and counts as no Variable.
                        variable = ((CoreValue)member).ValueAsString().Contains("@Var:") ? null : (CoreValue)member;
                        break;
                    case "ShowLabels":
                        showLabels = ((CoreValue)member).ValueAsBool();
                        break;
                    case "ShowScale":
                        showScale = ((CoreValue)member).ValueAsBool();
                        break;
                    case "ClipMode":
                        isClipMode = ((CoreValue)member).ValueAsBool();
                        break;
                    case "ScalePath":
                        // The reference is followed at update time, so the field holds the struct
                        // that ScalePath points to at that moment.
                        coreScale = (CoreStruct)((CoreObjectRef)member).ReferencedObject;
                        break;
                    case "LabelsPath":
                        coreLabels = (CoreStruct)((CoreObjectRef)member).ReferencedObject;
                        break;
					
					default:
						break;
				}
            }
            catch (System.Exception)
            {
                Trace.Debug("Error in UpdateMember() for GaugePartView");
            }
        }

        protected override void InitializeChildren()
        {
            base.InitializeChildren();
                // Runs only after the base child initialization has finished.
                UpdateElementLayouts();
        }


        /// <summary>
        /// Clamps v into Min..Max and returns its place as 0 to 100; with Min 10 and Max 30, v 25
        /// gives 75, and v 40 is clamped to 30 and gives 100.
        /// </summary>
        protected double CalculatePercentFromValue(double v)
        {
            // Restrict value to the range specified by minValue/maxValue
            if (v < minValue)
            {
                v = minValue;
            }
            if (v > maxValue)
            {
                v = maxValue;
            }

            // Calculate percent
            // An empty range (Max equal to Min) gives 0.
            double valueRange = (maxValue - minValue);
            double percent = valueRange == 0 ? 0 : (v - minValue) / valueRange;

            // Multiply by 100
            percent = percent * 100;

            return percent;
        }

        /// <summary>
        /// Takes a fraction, not a 0 to 100 figure: with Min 10 and Max 30, percent 0.25 gives 15;
        /// results outside the range are clamped to Min or Max.
        /// </summary>
        protected double CalculateValueFromPercent(double percent)
        {
            double v;

            // determine the value for this percent
            double valueRange = (maxValue - minValue);
            v = minValue + valueRange * percent;

            // Ensure that value is within the range specified by Min/Max
            if (v < minValue)
            {
                v = minValue;
            }
            else if (v > maxValue)
            {
                v = maxValue;
            }

            return v;
        }

        protected virtual void UpdateElementLayouts()
        {
            // NO-OP: Implemented by subclasses
        }

        /// <summary>
        /// The argument is a fraction: 0.25 becomes "25%".
        /// </summary>
        protected string BuildSizeString(float percent)
        {
            return (percent * 100).ToString() + "%";
        }

        /// <summary>
        /// Uses the first letter of the enum name, so Top, Middle and Bottom map to T, M and B.
        /// </summary>
        protected string VertAlignToLayoutChar(VertAlign vertAlign)
        {
            return vertAlign.ToString().Substring(0, 1);
        }
        /// <summary>
        /// Same rule: Left, Center and Right map to L, C and R.
        /// </summary>
        protected string HorizAlignToLayoutChar(HorizAlign horizAlign)
        {
            return horizAlign.ToString().Substring(0, 1);
        }

        public override void Dispose()
        {
            // Drops the scale and labels references before the base disposal runs.
            coreScale = null;
            coreLabels = null;
            base.Dispose();
        }
    }
}
