/*
 * Reports an XML parse error; its message gives the line and column that the XmlTextReader had
 * reached when it was constructed.
 */
using System;
using System.Xml;


namespace HMI.Utils
{
    class XmlParserException : Exception
    {

        protected string message;
        public override string Message
        {
            get { return message; }
        }

        public XmlParserException(XmlTextReader reader)
        {
            message = "Error Parsing XML: Line=" + reader.LineNumber + " Pos=" + reader.LinePosition;
        }
    }
}
