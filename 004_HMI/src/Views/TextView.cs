/*
 * Draws one string in a font set by the Font, TextSize and FontStyle members, aligned within
 * drawRect. UpdateMember keeps textToDisplay current by reformatting through Util.FormatText
 * whenever the value or a number-format setting changes. The number-format settings substitute a
 * fixed sample double, and a Value whose text contains "@Var:" is swapped for the "AaBbCc"
 * placeholder. BeforeDraw copies any pending alignment change into the StringFormat. Draw then
 * renders the text clipped to the view and shifted by yAdjust, saving and restoring the graphics
 * state around it.
 */
using System;
using System.Drawing;
using HMI.Layouts;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
    /// <summary>
    /// Implements a view for text drawing.  You can set the data through Value, which takes a string; through Format, which is an enum giving the system some constraints about how to display a number; or through the ValueFormat, which takes a format string.
    /// </summary>
    public class TextView : PaintedObjectView
    {
        #region Variables
        /// <summary>
        /// The value that is formatted for display, either the struct's own Value member or a
        /// placeholder substituted in UpdateMember.
        /// </summary>
        protected CoreValue valueMember;

        protected TextFormat textFormat;
        protected string textToDisplay;

        protected bool enableDigitGrouping;

        protected int decimalDigits;

        protected HorizAlign horizAlignment;
        protected VertAlign vertAlignment;
        /// <summary>
        /// Vertical shift applied before DrawString; it starts at zero, and a positive value moves
        /// the text down.
        /// </summary>
        protected float yAdjust;

        protected FontStyle fontStyle;
        protected string fontName;
        protected Font font;
        protected float fontSize;
        protected float adjustedFontSize;

        /// <summary>
        /// Set by HAlign, VAlign and TextSize; UpdateAlignment copies the alignment into layout
        /// only while this is set, then clears it.
        /// </summary>
        protected bool isAlignmentDirty;

        /// <summary>
        /// StringFormat handed to DrawString, whose Alignment and LineAlignment UpdateAlignment
        /// keeps in step with the alignment fields.
        /// </summary>
        private StringFormat layout;

        #endregion

        #region Constructor
        public TextView(CoreStruct coreStruct, DisplayObjectView theParentView = null) : base(coreStruct, theParentView)
        {
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Defaults are centered both ways at size 14. Because fontName starts null, no Font exists
        /// until a Font member arrives, and Draw skips drawing until then.
        /// </summary>
        protected override void Initialize()
        {
            base.Initialize();

            valueMember = null;

            textFormat = TextFormat.None;
            textToDisplay = null;

            enableDigitGrouping = true;

            decimalDigits = 0;

            horizAlignment = HorizAlign.Center;
            vertAlignment = VertAlign.Middle;
            yAdjust = 0f;

            //font properties
            fontStyle = System.Drawing.FontStyle.Regular;
            fontName = null;
            fontSize = 14;
            adjustedFontSize = 14;

            valueMember = new CoreValueString("Value", "AaBbCc");

            this.layout = new StringFormat();
        }

        /// <summary>
        /// Formatting always uses the current field values, so the order in which members arrive
        /// matters. For example, Value "5" followed by a Format other than None ends up showing the
        /// sample double, not 5, because Format replaces valueMember. Format None keeps the current
        /// value. EnableDigitGrouping and DecimalDigits always substitute the sample double. A
        /// member that is not a CoreValue throws in the cast, and the exception is caught and
        /// traced with its stack.
        /// </summary>
        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);

            try
            {
                switch (member.Name)
                {
                    case "Value":
                        valueMember = (CoreValue)member;
                        textToDisplay = Util.FormatText(valueMember, textFormat, decimalDigits, enableDigitGrouping);

                        if (textToDisplay.Contains("@Var:"))
                        {
                            valueMember = new CoreValueString("Value", "AaBbCc");
                            textToDisplay = Util.FormatText(valueMember, textFormat, decimalDigits, enableDigitGrouping);
                        }

                        break;

                    case "Format":
                        textFormat = Enums.ParseTextFormat(((CoreValue)member).ValueAsString(false));

                        if (textFormat != TextFormat.None)
                            valueMember = new CoreValueDouble("Value", 123456.123456789);

                        textToDisplay = Util.FormatText(valueMember, textFormat, decimalDigits, enableDigitGrouping);

                        break;

                    case "EnableDigitGrouping":
                        valueMember = new CoreValueDouble("Value", 123456.123456789);
                        enableDigitGrouping = ((CoreValue)member).ValueAsBool();
                        textToDisplay = Util.FormatText(valueMember, textFormat, decimalDigits, enableDigitGrouping);
                        break;

                    case "DecimalDigits":
                        valueMember = new CoreValueDouble("Value", 123456.123456789);
                        decimalDigits = ((CoreValue)member).ValueAsInt();
                        textToDisplay = Util.FormatText(valueMember, textFormat, decimalDigits, enableDigitGrouping);
                        break;

                    case "HAlign":
                        String hAlignString = ((CoreValue)member).ValueAsString(false);
                        this.horizAlignment = Enums.ParseHorizAlign(hAlignString);
                        isAlignmentDirty = true;
                        break;

                    case "VAlign":
                        String vAlignString = ((CoreValue)member).ValueAsString(false);
                        this.vertAlignment = Enums.ParseVertAlign(vAlignString);
                        isAlignmentDirty = true;
                        break;

                    case "TextSize":
                        // The fill paint is allocated before the font changes because Draw needs
                        // both a paint and a font; only TextSize, not FontStyle or Font, also
                        // marks alignment dirty.
                        this.AllocateFillPaint();

                        this.fontSize = ((CoreValue)member).ValueAsFloat();
                        this.CreateFont();

                        isAlignmentDirty = true;
                        break;

                    case "FontStyle":
                        this.AllocateFillPaint();

                        String styleString = ((CoreValue)member).ValueAsString(false);
                        this.fontStyle = Enums.ParseFontStyle(styleString);
                        this.CreateFont();
                        break;

                    case "Font":
                        this.AllocateFillPaint();

                        this.fontName = ((CoreValue)member).ValueAsString(false);
                        this.CreateFont();
                        break;
                }
            }
            catch (Exception ex)
            {
                Trace.Debug("Error in UpdateMember() for TextView: " + ex.StackTrace);
            }
        }

       
        /// <summary>
        /// Needs both a name and a positive size, otherwise the current font is kept; for example,
        /// TextSize 0, or any size before a Font member arrives, leaves font unchanged.
        /// </summary>
        protected void CreateFont()
        {
            if (fontName != null && fontSize > 0)
            {
                // The font replaced is released.
                if (font != null)
                    font.Dispose();
                font = Util.CreateFont(fontName, fontSize, fontStyle);
            }
        }

        /// <summary>
        /// Returns a per-font factor from a fixed table; names not listed, including null, get the
        /// same factor as Arial.
        /// </summary>
        protected float GetFontSizeMultiplier(string fontName)
        {
            switch (fontName) 
            {
                case "Arial":
                    return 1.4f;

                case "Bauhaus":
                    return 1.368f;

                case "CourierNew":
                    return 1.442f;

                case "Impact":
                    return 1.319f;

                case "IrisUPC":
                    return 1.345f;

                case "LilyUPC":
                    return 1.372f;

                case "MonotypeCorsiva":
                    return 1.31f;

                case "Nyala":
                    return 1.34f;

                case "Tahoma":
                    return 1.48f;

                case "TimesNewRoman":
                    return 1.48f;
                    
                default:
                    return 1.4f;
            }
        }

        /// <summary>
        /// Alignment is refreshed here, right before Draw, so several HAlign or VAlign changes
        /// between frames cost a single update.
        /// </summary>
        public override void BeforeDraw(Graphics g)
        {
            base.BeforeDraw(g);
            UpdateAlignment();
        }

        public override void Draw(Graphics context)
        {
            // Nothing is drawn until the fill paint, the text and the font all exist. The state
            // pushed onto savedStates is popped right after, so this view's clip and translation
            // do not carry over to siblings drawn later.
            if (isVisible && fillPaint != null && textToDisplay != null && font != null)
            {
                savedStates.Push(context.Save());

                // The clip covers width by height from the origin of the current coordinates and
                // is set before the yAdjust shift is applied.
                RectangleF clipRect = new RectangleF(0, 0, width, height);
                context.SetClip(clipRect);

                context.TranslateTransform(0, yAdjust);
                context.DrawString(textToDisplay, font, fillPaint, drawRect, layout);

                context.Restore(savedStates.Pop());
            }
        }

        /// <summary>
        /// Returns early with no text and leaves the flag set, so a pending change is still applied
        /// once text exists. Left, Right and Center map to Near, Far and Center, and Top, Middle
        /// and Bottom map to Near, Center and Far.
        /// </summary>
        protected void UpdateAlignment()
        {
            if (textToDisplay == null || textToDisplay.Length <= 0)
                return;

            if (!isAlignmentDirty)
                return;

            switch (this.horizAlignment)
            {
                case HorizAlign.Left:
                   layout.Alignment = StringAlignment.Near;
                   break;

                case HorizAlign.Right:
                   layout.Alignment = StringAlignment.Far;
                   break;

                case HorizAlign.Center:
                   layout.Alignment = StringAlignment.Center;
                   break;
            }

            switch (this.vertAlignment)
            {
                case VertAlign.Top:
                   layout.LineAlignment = StringAlignment.Near;
                   break;

                case VertAlign.Middle:
                   layout.LineAlignment = StringAlignment.Center;
                   break;

                case VertAlign.Bottom:
                   layout.LineAlignment = StringAlignment.Far;
                   break;
            }

            isAlignmentDirty = false;
        }

        #endregion
    }
}
