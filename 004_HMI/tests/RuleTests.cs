using System;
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
            Assert.Equal(unchecked((int)0xFF00FF00), new CoreValueColor("c", "0xFF00FF00").SolidColor);
            Assert.Equal(unchecked((int)0x800000FF), new CoreValueColor("c", "#800000FF").SolidColor);
            CoreValueColor linear = new CoreValueColor("c", "G:0,0|1,0|0xFFFF0000,0xFF0000FF|0,1");
            Assert.Equal(GradientType.Linear, linear.GradientType);
            Assert.Equal(new[] { 1f, 0f }, linear.GradientEnd);
            Assert.Equal("G:0,0|1,0|0xFFFF0000,0xFF0000FF|0x0,0x1", linear.ValueAsString());
            CoreValueColor radial = new CoreValueColor("c", "R:0.5,0.5|0xFFFFFFFF,0xFF000000|0,1");
            Assert.Equal(GradientType.Radial, radial.GradientType);
            Assert.Null(radial.GradientEnd);
            Assert.True(new HMI.Views.Paint(radial).IsGradient);
        }

        [Fact]
        public void ReferencesAndValuePathsFindTheirMembers()
        {
            FenriRa.DrawEngine engine = Drawing.Load(Drawing.PartXml(
                Drawing.Child("Rectangle", 0, 0, 10, 10, "<Color name=\"FillColor\">0xFF123456</Color>") +
                Drawing.Child("Ellipse", 0, 0, 10, 10, "<Color name=\"FillColor\">@Part:Children[0].FillColor</Color>")));
            CoreStruct part = Drawing.Part(engine, 1);
            Assert.Equal("0xFF123456", ((CoreValue)part.FindObject("Children[1].FillColor")).ValueAsString());
            Assert.Same(part.FindObject("Children[0].FillColor"), part.FindObject("Children.0.FillColor"));
            Assert.True(engine.PartPropertyChange(1, "Children[0].FillColor", "0xFF654321"));
            Assert.Equal("0xFF654321", ((CoreValue)part.FindObject("Children[1].FillColor")).ValueAsString());
        }

        [Theory]
        [InlineData(ByteOrder.BigEndian)]
        [InlineData(ByteOrder.LittleEndian)]
        public void EachValueTypeEncodesAndDecodesInTheByteOrder(ByteOrder order)
        {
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
            Assert.Equal(0x01020304, ByteOrderConverter.DecodeInt(ByteOrderConverter.EncodeInt(0x01020304, order), order));
        }

        [Fact]
        public void BigAndLittleEndianLayTheBytesOutInOppositeOrder()
        {
            Assert.Equal(new byte[] { 1, 2, 3, 4 }, ByteOrderConverter.EncodeInt(0x01020304, ByteOrder.BigEndian));
            Assert.Equal(new byte[] { 4, 3, 2, 1 }, ByteOrderConverter.EncodeInt(0x01020304, ByteOrder.LittleEndian));
            Assert.NotEqual(ByteOrderConverter.EncodeInt(0x01020304, ByteOrder.BigEndian), ByteOrderConverter.EncodeInt(0x01020304, ByteOrder.BigEndianLowWordFirst));
        }

        static bool Quality(Variable v) => ((CoreValue)v.coreStruct.GetMember("IsQualityGood")).ValueAsBool();

        static CoreStruct VariableStruct(string dataType)
        {
            CoreStruct s = new CoreStruct("Level", "Variable");
            s.AddMember(new CoreValueString("DataType", dataType));
            return s;
        }

        [Fact]
        public void VariablesHoldAValueOfTheirTypeAndAQualityFlag()
        {
            Variable level = new Variable(VariableStruct("DINT"));
            Assert.IsType<CoreValueInt>(level.Value);
            Assert.True(Quality(level));
            level.SetIntValue(40);
            level.AddInt(2);
            level.Increment();
            Assert.Equal(43, level.ValueAsInt());
            Variable pump = new Variable(VariableStruct("BOOL"));
            pump.Toggle();
            Assert.True(pump.ValueAsBool());
            RemoteVariable remote = new RemoteVariable(VariableStruct("REAL"));
            Assert.IsType<CoreValueFloat>(remote.Value);
            Assert.False(Quality(remote));
            remote.SetDoubleValue(1.5);
            Assert.Equal(1.5f, remote.ValueAsFloat());
        }
    }
}
