/*
 * Tests the value rules directly, without drawing. It covers how CoreValueColor parses and prints
 * solid and gradient colours, and that number text reads and prints with a point under a
 * comma-decimal culture. It also covers how text reads as a bool and how references and value
 * paths resolve in a loaded part. Further tests cover how DataBuffer and ByteOrderConverter lay
 * out each numeric type, and what value and quality Variable and RemoteVariable start with. Only
 * the culture test changes shared state, the thread's culture, and it restores that in finally.
 */
using System;
using System.Globalization;
using System.Threading;
using HMI.Core;
using HMI.DataHandling;
using HMI.Utils;
using HMI.Variables;
using Xunit;

namespace HMI.Tests
{
    /// <summary>The rules the drawing jobs rest on: colours, references, value paths, byte orders, variables.</summary>
    public class RuleTests
    {
        [Fact]
        public void ColoursParseSolidAndGradientAndPrintBack()
        {
            // Solid colours read as ARGB ints from 0x or # hex. unchecked lets a value whose alpha
            // is 0x80 or more cast to a negative int.
            Assert.Equal(unchecked((int)0xFF00FF00), new CoreValueColor("c", "0xFF00FF00").SolidColor);
            Assert.Equal(unchecked((int)0x800000FF), new CoreValueColor("c", "#800000FF").SolidColor);
            // A linear gradient text has four bar-separated fields: start point, end point,
            // colours and positions. It prints back unchanged, and a duplicate keeps its
            // positions.
            CoreValueColor linear = new CoreValueColor("c", "G:0,0|1,0|0xFFFF0000,0xFF0000FF|0,1");
            Assert.Equal(GradientType.Linear, linear.GradientType);
            Assert.Equal(new[] { 1f, 0f }, linear.GradientEnd);
            Assert.Equal("G:0,0|1,0|0xFFFF0000,0xFF0000FF|0,1", linear.ValueAsString());
            Assert.Equal(new[] { 0f, 1f }, ((CoreValueColor)linear.Duplicate()).GradientPositions);
            // The radial form gives only a centre point, so GradientEnd is null, and Paint still
            // counts it as a gradient.
            CoreValueColor radial = new CoreValueColor("c", "R:0.5,0.5|0xFFFFFFFF,0xFF000000|0,1");
            Assert.Equal(GradientType.Radial, radial.GradientType);
            Assert.Null(radial.GradientEnd);
            Assert.True(new HMI.Views.Paint(radial).IsGradient);
            // Empty text and a colour name both fall back to opaque black.
            Assert.Equal(unchecked((int)0xFF000000), new CoreValueColor("c", "").SolidColor);
            Assert.Equal(unchecked((int)0xFF000000), new CoreValueColor("c", "red").SolidColor);
            CoreValueColor red = new CoreValueColor("c", "0xFFFF0000");
            // Setting gradient text that stops after its two points leaves the colour as it was,
            // still solid red.
            red.SetStringValue("G:0,0|1,0");
            Assert.Equal("0xFFFF0000", red.ValueAsString());
        }

        [Fact]
        public void NumbersWrittenAsTextReadBackAlikeUnderACommaDecimalCulture()
        {
            // The old culture is kept to restore in finally. Under de-DE, one and a half is
            // written 1,5, and the test must not leave that culture on the thread for later tests.
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                // Each setter must read the point as a decimal point whatever the culture. The
                // string value must also add as a number and print with a point: 1.5 plus 1 prints
                // as 2.5.
                CoreValueDouble d = new CoreValueDouble("d", 0);
                d.SetStringValue("1.5");
                Assert.Equal(1.5, d.ValueAsDouble());
                CoreValueFloat f = new CoreValueFloat("f", 0);
                f.SetStringValue("2.5");
                Assert.Equal(2.5f, f.ValueAsFloat());
                CoreValueString s = new CoreValueString("s", "1");
                s.SetDoubleValue(1.5);
                s.AddFloat(1);
                Assert.Equal("2.5", s.ValueAsString());
                // Fractional gradient points must print back with points, not commas.
                const string Gradient = "G:0.5,0|1,0.5|0xFFFF0000,0xFF0000FF|0,1";
                Assert.Equal(Gradient, new CoreValueColor("c", Gradient).ValueAsString());
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void TextReadsAsBoolByItsWordOrItsNumber()
        {
            // Empty text reads as false, and so does the word false. SetBoolValue(true) followed
            // by Toggle leaves the text 0, so a bool held in text is written as a number. A
            // non-zero number such as 0.5 reads as true.
            CoreValueString s = new CoreValueString("s", "");
            Assert.False(s.ValueAsBool());
            s.SetStringValue("false");
            Assert.False(s.ValueAsBool());
            s.SetBoolValue(true);
            Assert.True(s.ValueAsBool());
            s.Toggle();
            Assert.Equal("0", s.ValueAsString());
            s.SetStringValue("0.5");
            Assert.True(s.ValueAsBool());
        }

        [Fact]
        public void ReferencesAndValuePathsFindTheirMembers()
        {
            // Child 1's FillColor refers to child 0's through an @Part: path. Levels is an array
            // of three floats, and Missing refers to a member the part does not have.
            FenriRa.DrawEngine engine = Drawing.Load(Drawing.PartXml(
                Drawing.Child("Rectangle", 0, 0, 10, 10, "<Color name=\"FillColor\">0xFF123456</Color>") +
                Drawing.Child("Ellipse", 0, 0, 10, 10, "<Color name=\"FillColor\">@Part:Children[0].FillColor</Color>")).Replace("</Part>",
                "<Array name=\"Levels\"><Float>1</Float><Float>2</Float><Float>3</Float></Array><Int name=\"Missing\">@Part:Nothing</Int></Part>"));
            CoreStruct part = Drawing.Part(engine, 1);
            Assert.Equal("0xFF123456", ((CoreValue)part.FindObject("Children[1].FillColor")).ValueAsString());
            // Both index forms must return the very same object, not two equal ones.
            Assert.Same(part.FindObject("Children[0].FillColor"), part.FindObject("Children.0.FillColor"));
            Assert.Equal("3", ((CoreValue)part.FindObject("Levels[2]")).ValueAsString());
            // An index past the two children gives null, and the reference that finds nothing
            // reads as 0.
            Assert.Null(part.FindObject("Children[9]"));
            Assert.Equal(0, ((CoreValue)part.FindObject("Missing")).ValueAsInt());
            // Changing child 0's colour shows through the reference in child 1, so reading the
            // reference gives its target's current value.
            Assert.True(engine.PartPropertyChange(1, "Children[0].FillColor", "0xFF654321"));
            Assert.Equal("0xFF654321", ((CoreValue)part.FindObject("Children[1].FillColor")).ValueAsString());
        }

        [Theory]
        [InlineData(ByteOrder.BigEndian)]
        [InlineData(ByteOrder.LittleEndian)]
        public void EachValueTypeEncodesAndDecodesInTheByteOrder(ByteOrder order)
        {
            // A 64-byte buffer has room for all eight values, which take 2+2+4+4+4+8+8+8 = 40
            // bytes. Rewind moves the position back, so the decodes read the values in the order
            // they were written.
            DataBuffer buffer = new DataBuffer(64);
            Assert.True(buffer.EncodeShort(-1234, order));
            Assert.True(buffer.EncodeUshort(54321, order));
            Assert.True(buffer.EncodeInt(-123456789, order));
            Assert.True(buffer.EncodeUint(3000000000, order));
            Assert.True(buffer.EncodeFloat(3.25f, order));
            Assert.True(buffer.EncodeLong(-1234567890123L, order));
            Assert.True(buffer.EncodeUlong(12345678901234567890UL, order));
            Assert.True(buffer.EncodeDouble(-2.5e100, order));
            buffer.Rewind();
            Assert.Equal(-1234, buffer.DecodeShort(order));
            Assert.Equal(54321, buffer.DecodeUshort(order));
            Assert.Equal(-123456789, buffer.DecodeInt(order));
            Assert.Equal(3000000000, buffer.DecodeUint(order));
            Assert.Equal(3.25f, buffer.DecodeFloat(order));
            Assert.Equal(-1234567890123L, buffer.DecodeLong(order));
            Assert.Equal(12345678901234567890UL, buffer.DecodeUlong(order));
            Assert.Equal(-2.5e100, buffer.DecodeDouble(order));
            // The array form of ByteOrderConverter must also round-trip in each order.
            Assert.Equal(0x01020304, ByteOrderConverter.DecodeInt(ByteOrderConverter.EncodeInt(0x01020304, order), order));
        }

        [Fact]
        public void BigAndLittleEndianLayTheBytesOutInOppositeOrder()
        {
            // 0x01020304 lays out as 1,2,3,4 big-endian and 4,3,2,1 little-endian. The
            // low-word-first order must differ from plain big-endian.
            Assert.Equal(new byte[] { 1, 2, 3, 4 }, ByteOrderConverter.EncodeInt(0x01020304, ByteOrder.BigEndian));
            Assert.Equal(new byte[] { 4, 3, 2, 1 }, ByteOrderConverter.EncodeInt(0x01020304, ByteOrder.LittleEndian));
            Assert.NotEqual(ByteOrderConverter.EncodeInt(0x01020304, ByteOrder.BigEndian), ByteOrderConverter.EncodeInt(0x01020304, ByteOrder.BigEndianLowWordFirst));
        }

        /// <summary>
        /// Reads the IsQualityGood member that a variable keeps in its struct.
        /// </summary>
        static bool Quality(Variable v) => ((CoreValue)v.coreStruct.GetMember("IsQualityGood")).ValueAsBool();

        /// <summary>
        /// A bare variable struct that carries only its DataType text.
        /// </summary>
        static CoreStruct VariableStruct(string dataType)
        {
            CoreStruct s = new CoreStruct("Level", "Variable");
            s.AddMember(new CoreValueString("DataType", dataType));
            return s;
        }

        [Fact]
        public void VariablesHoldAValueOfTheirTypeAndAQualityFlag()
        {
            // DINT gives an int value whose quality starts good. Worked example: 40, plus 2, plus
            // 1 from Increment gives 43.
            Variable level = new Variable(VariableStruct("DINT"));
            Assert.IsType<CoreValueInt>(level.Value);
            Assert.True(Quality(level));
            level.SetIntValue(40);
            level.AddInt(2);
            level.Increment();
            Assert.Equal(43, level.ValueAsInt());
            // A BOOL reads true after a single Toggle.
            Variable pump = new Variable(VariableStruct("BOOL"));
            pump.Toggle();
            Assert.True(pump.ValueAsBool());
            // A remote REAL holds a float and starts with its quality not good. A double set into
            // it reads back as the float 1.5.
            RemoteVariable remote = new RemoteVariable(VariableStruct("REAL"));
            Assert.IsType<CoreValueFloat>(remote.Value);
            Assert.False(Quality(remote));
            remote.SetDoubleValue(1.5);
            Assert.Equal(1.5f, remote.ValueAsFloat());
        }
    }
}
