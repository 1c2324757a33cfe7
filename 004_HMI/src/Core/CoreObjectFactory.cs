using System;
using System.Collections.Generic;
using System.Xml;

using HMI.Utils;
using HMI.Variables;
using HMI.Drawing;
using System.Drawing;
using System.Drawing.Drawing2D;
using HMI.AnimationRules;
using HMI.Actions;

namespace HMI.Core
{
	// Constructs data model objects from an XML file.
	public class CoreObjectFactory
	{
        // Forbid an instance of this class
        private CoreObjectFactory()
        {
        }

        //
        // Parses the elements of an array until the end element of the parent node is found.
        //
        // o r           - The XMLTextReader that points to the current XML node to parse.
        // o parentArray - The array that receives the parsed elements.
        //
		public static void ParseArrayElements(XmlTextReader r, CoreArray parentArray)
		{
                // MoveToContent skips whitespace, comments and processing instructions, so the
                // loop test only ever sees elements, text or end elements.
                r.MoveToContent();
                // The reader must enter positioned just inside the array element, on its first
                // child or on the array's own end element; the loop ends at the end element of
                // the array's depth.
                int arrayDepth = r.NodeType == XmlNodeType.EndElement ? r.Depth : r.Depth - 1;
                while ( r.NodeType != XmlNodeType.EndElement || r.Depth != arrayDepth ) // Stop when the endElement for the parent node is found
                {
                    if (r.NodeType == XmlNodeType.Element)
                    {
                        // ParseOneMember consumes the member's content and children, so after it
                        // returns the reader sits on that member's end element, on a scalar
                        // member's text, or on the next node for a self-closing member.
                        CoreObject newObject = ParseOneMember(r);
                        if (newObject != null)
                            parentArray.AppendElement(newObject);
                    }
                    // Read then MoveToContent steps past the node just handled; a text node
                    // directly inside the array is skipped here and never becomes an element.
                    r.Read();
                    r.MoveToContent();
                }
		}

		//
		// Parse the members of a struct, complex members recurse to parse their children
		//
		public static void ParseObjectMembers(XmlTextReader r, CoreStruct parentStruct)
		{
            // The caller has already read past the struct's start tag, so the reader sits one
            // level below the struct; the loop ends when the reader climbs back to the struct's
            // own depth, its end element.
            int structDepth = r.Depth - 1; // Save this for the terminating condition

            r.MoveToContent();
            // Depth rather than EndElement is tested because nested members emit their own end
            // elements, and those must not end this struct.
            while ( r.Depth != structDepth ) // Stop when the endElement for the parent node is found
            {
                if (r.NodeType == XmlNodeType.Element)
                {
                    CoreObject newObject = ParseOneMember(r);
                    if (newObject != null)
                    {
                        parentStruct.AddMember(newObject);
                    }
                }
                r.Read();
                r.MoveToContent();
            }
		}


        /// <summary>
        /// Only a leading '=' counts; an '=' anywhere else does not make the string an expression.
        /// </summary>
        public static bool IsExpression(string name)
        {
            if (name.StartsWith("=")) // It's an expression
                return true;
            return false;
        }

        protected static string SkipOpenParens(string s)
        {
            if (s.Length > 0)
            {
                int index = 0;
                // Indexes without a length check, so a string made only of '(' characters throws
                // IndexOutOfRange.
                while (s[index] == '(')
                    index ++;
                if (index > 0)
                {
                    s = s.Substring(index);
                }
            }
            return s;
        }

        public static bool IsCoreValueReference(string name)
        {
            name = SkipOpenParens(name);
            // '@' and '$' are both value references; they differ only in whether notification is
            // requested.
            if (name.StartsWith("@") || name.StartsWith("$") )	// It's a value reference
            {
                name = name.Substring(1);
                // Only these four scopes count; "@Other:x" is treated as a plain value, not a
                // reference.
                if (name.StartsWith("Project:") || name.StartsWith("Panel:") || name.StartsWith("Part:") || name.StartsWith("Var:")) // considered a complex reference
                {
                    return true;
                }
            }
            return false;
        }

        public static bool IsCoreObjectReference(string name)
        {
            name = SkipOpenParens(name);
            // Object references use '#' and have no "Var:" scope, unlike value references.
            if (name.StartsWith("#") )	// It's an object reference
            {
                name = name.Substring(1);
                if (name.StartsWith("Project:") || name.StartsWith("Panel:") || name.StartsWith("Part:")) // considered a complex reference
                {
                    return true;
                }
            }
            return false;
        }

        //
        // Return wether or not the reference is to be to used for notification.
        // Currently @:Var:x means notification, while $:Var:x means no notification is wanted.
        //
        public static bool IsReferenceNotificationRequested(string name)
        {
            // Opening parentheses of a composite reference are skipped, so "(@Part:a).b" requests
            // notification.
            return SkipOpenParens(name).StartsWith("@");
        }

        public static IValue FindReferencedCoreValue(string reference, out CoreValueRefType refType, CoreStruct part = null)
        {
            // Composite form is "(inner)" + one separator character + member path; the inner
            // reference is resolved first, then the path is looked up in what it refers to.
            if (reference.StartsWith("(")) // Complex reference - composite with drill down operator
            {
                // find the drill down operator
                int splitIndex = reference.LastIndexOf(')');
                // Example: for "(@Part:a).b" the last ')' is at index 9, so nChar is 8 and
                // innerReference is "@Part:a"; memberPath starts two past the ')', giving "b".
                int nChar = splitIndex - 1;
                string innerReference = reference.Substring(1, nChar);
                string memberPath = reference.Substring(splitIndex + 2);

                // The recursion passes refType through, but every failure path below falls through
                // and resets it to InvalidRef.
                IValue firstRef = FindReferencedCoreValue(innerReference, out refType, part);
                if (firstRef != null && firstRef is CoreValueRef)
                {
                    CoreValueRef coreValueRef = (CoreValueRef)firstRef;
                    if (coreValueRef.ReferencedObject is CoreStruct)
                    {
                        CoreStruct coreStruct = (CoreStruct)coreValueRef.ReferencedObject;
                        CoreObject foundObject = coreStruct.FindObject(memberPath);
                        if (foundObject is IValue)
                        {
                            return (IValue)foundObject;
                        }
                    }
                    else if (coreValueRef.ReferencedObject is Variable)
                    {
                        Variable variable = (Variable)coreValueRef.ReferencedObject;
                        CoreObject foundObject = variable.coreStruct.FindObject(memberPath);
                        if (foundObject is IValue)
                        {
                            return (IValue)foundObject;
                        }
                    }
                }
            }
            else
            {
                // Drops the first character, whether '@' or '$'.
                reference = reference.Substring(1);             // Skip the '@'

                // The scope keeps its trailing colon, e.g. "Part:"; with no colon IndexOf gives -1
                // and scope becomes the empty string, matching no case.
                string scope = reference.Substring(0,reference.IndexOf(":")+1);
                reference = reference.Substring(scope.Length);
                switch (scope)
                {
                    case "Part:":
                        if (part != null)
                        {
                            CoreObject coreObject = part.FindObject(reference);		// Find it by full path
                            // A Part reference resolves only to a plain CoreValue, not a nested
                            // struct or array.
                            if (coreObject != null && coreObject is CoreValue)
                            {
                                refType = CoreValueRefType.PartRef;
                                return (CoreValue)coreObject;
                            }
                        }
                        break;
                    case "Var:":
                        // Var references are not resolved here; a string value holding the
                        // reference text is returned with InvalidRef, and it is always rewritten
                        // with the '@' prefix even if the source used '$'.
                        refType = CoreValueRefType.InvalidRef;
                        return new CoreValueString("String", "@Var:" + reference, null);
                }
            }

            refType = CoreValueRefType.InvalidRef;
            return null;
        }

        public static CoreObject FindReferencedCoreObject(string reference, out CoreObjectRefType refType, CoreStruct part = null)
        {
            if (reference.StartsWith("(")) // Complex reference - composite with drill down operator
            {
                // find the drill down operator
                int splitIndex = reference.LastIndexOf(')');
                int nChar = splitIndex - 1;
                // Same split as the value version: "(#Part:a).b" gives innerReference "#Part:a" and
                // memberPath "b".
                string innerReference = reference.Substring(1, nChar);
                string memberPath = reference.Substring(splitIndex + 2);

                CoreObject firstRef = FindReferencedCoreObject(innerReference, out refType, part);
                // The inner result must itself be a CoreValueRef for the drill-down to proceed;
                // any other object makes the whole reference fail.
                if (firstRef != null && firstRef is CoreValueRef)
                {
                    CoreValueRef coreValueRef = (CoreValueRef)firstRef;
                    if (coreValueRef.ReferencedObject is CoreStruct)
                    {
                        CoreStruct coreStruct = (CoreStruct)coreValueRef.ReferencedObject;
                        CoreObject foundObject = coreStruct.FindObject(memberPath);
                        return foundObject;
                    }
                    else if (coreValueRef.ReferencedObject is Variable)
                    {
                        Variable variable = (Variable)coreValueRef.ReferencedObject;
                        CoreObject foundObject = variable.coreStruct.FindObject(memberPath);
                        return foundObject;
                    }
                }
            }
            else
            {
                // Drops the leading '#'.
                reference = reference.Substring(1);             // Skip the '#'

                string scope = reference.Substring(0, reference.IndexOf(":") + 1);
                reference = reference.Substring(scope.Length);
                switch (scope)
                {
                    case "Part:":
                        if (part != null)
                        {
                            // Unlike value references, any found object is accepted, including
                            // structs and arrays.
                            CoreObject coreObject = part.FindObject(reference);		// Find it by full path
                            if (coreObject != null)
                            {
                                refType = CoreObjectRefType.PartRef;
                                return coreObject;
                            }
                        }
                        break;
                }
            }
            refType = CoreObjectRefType.InvalidRef;
            
            return null;
        }

		/// <summary>
		/// Reads one member element, advancing the reader through its content; the element's local
		/// name chooses the type and the optional "name" attribute its name. Any exception is
		/// logged and rethrown as XmlParserException.
		/// </summary>
		public static CoreObject ParseOneMember(XmlTextReader r)
		{
			CoreObject coreObject = null;
			try
			{
                string typeName = r.LocalName;

                string objectName = r.GetAttribute("name");
                if (objectName == null)
                    objectName = typeName;										// Default to the type name
                Trace.Info("<" + typeName + " name='" + objectName + "'>");

                // The "of" attribute matters only on Array; on other types it is ignored.
                string arrayType = r.GetAttribute("of");
                bool isTypedArray = false;
                if (arrayType != null && typeName == "Array")
                    isTypedArray = true;

				// Moves off the start element so the element's text or first child is current.
				r.Read();
				r.MoveToContent();

				string requestedValueStr = null;
				// Text of a typed array is handled in the Array branch, not as a scalar value.
				if (r.NodeType == XmlNodeType.Text && !isTypedArray )
				{
					requestedValueStr = r.Value;
				}
				else if (r.NodeType == XmlNodeType.EndElement && typeName == "String") // No Text
				{
					// An empty String element gives an empty value; other empty scalars go to the
					// struct branch below.
					requestedValueStr = "";
				}
				else if (typeName == "Array") 
				{
                    if (isTypedArray)
                    {
                        // Typed arrays carry their whole content as one text node, parsed by the
                        // element type.
                        requestedValueStr = r.Value;

                        Trace.Info("arrayType=" + arrayType + " data=>" + requestedValueStr + "<");
                        switch (arrayType)
                        {
                            case "Float":
                                float[] floatArray = Util.ParseFloatArray(requestedValueStr);
                                CoreArray floatCoreArray = new CoreArray(objectName);
                                floatCoreArray.AppendFloatValues(floatArray);
                                coreObject = floatCoreArray;
                                break;
                            case "Double":
                                double[] doubleArray = Util.ParseDoubleArray(requestedValueStr);
                                CoreArray doubleCoreArray = new CoreArray(objectName);
                                doubleCoreArray.AppendDoubleValues(doubleArray);
                                coreObject = doubleCoreArray;
                                break;
                            case "Bool":
                                bool[] boolArray = Util.ParseBoolArray(requestedValueStr);
                                CoreArray boolCoreArray = new CoreArray(objectName);
                                boolCoreArray.AppendBoolValues(boolArray);
                                coreObject = boolCoreArray;
                                break;
                            case "Int":
                                int[] intArray = Util.ParseIntArray(requestedValueStr);
                                CoreArray intCoreArray = new CoreArray(objectName);
                                intCoreArray.AppendIntValues(intArray);
                                coreObject = intCoreArray;
                                break;
                            case "Long":
                                long[] longArray = Util.ParseLongArray(requestedValueStr);
                                CoreArray longCoreArray = new CoreArray(objectName);
                                longCoreArray.AppendLongValues(longArray);
                                coreObject = longCoreArray;
                                break;
                            case "Color":
                                // Colors are stored as integers parsed from hex text.
                                int[] colorArray = Util.ParseHexIntArray(requestedValueStr);
                                CoreArray colorCoreArray = new CoreArray(objectName);
                                colorCoreArray.AppendIntValues(colorArray);
                                coreObject = colorCoreArray;
                                break;
                            default:
                                throw (new XmlParserException(r));
                        }
                        // Typed arrays return at once and never go through the reference checks
                        // below.
                        return coreObject;
                    }
                    CoreArray coreArray = new CoreArray(objectName);
                    ParseArrayElements(r, coreArray);
                    return coreArray;
				}
				else
				{
					Trace.Info("Creating CoreObject: name=" + objectName + " type=" + typeName);
                    CoreStruct coreStruct = new CoreStruct(objectName, typeName);

                    // A part struct is pushed while its members parse, so Part: references inside
                    // it resolve against the innermost enclosing part.
                    if (IsPartType(typeName))
                        partsStack.Push(coreStruct);

                    // Recursion happens only when a child element follows; a struct with no
                    // children stays empty.
                    if (r.NodeType == XmlNodeType.Element)
                        ParseObjectMembers(r, coreStruct);

                    // Popped only after members are parsed, keeping push and pop paired; if
                    // parsing throws, the push is left on the stack until RemoveAllParts clears
                    // it.
                    if (IsPartType(typeName))
                        partsStack.Pop();

					return coreStruct;
				}

				// Produce a distinct reference type if the source string calls for it
                if ( IsCoreValueReference(requestedValueStr))			// Yes, this is a reference instance
				{
                    CoreStruct partStruct = null;
                    if (partsStack.Count > 0)
                        partStruct = partsStack.Peek();

					CoreValueRefType refType;
					IValue refdCoreVal = FindReferencedCoreValue(requestedValueStr, out refType, partStruct);
					if (refdCoreVal != null)
					{
                        bool requestNotification = IsReferenceNotificationRequested(requestedValueStr);
                        coreObject = new CoreValueRef(refdCoreVal, objectName, typeName, requestNotification, refType, null);
					}
					else
					{
						// An unresolved reference keeps its text and enclosing part, presumably
						// for later resolution by CoreValueRef.
						coreObject = new CoreValueRef(requestedValueStr, objectName, typeName, partStruct, null);
					}
				}
                else if (IsCoreObjectReference(requestedValueStr) )
                {
                    CoreStruct partStruct = null;
                    if (partsStack.Count > 0)
                        partStruct = partsStack.Peek();

                    coreObject = new CoreObjectRef(requestedValueStr, objectName, typeName, partStruct, null);
                }
				else
				{
					switch ( typeName )
					{
					case "Double":
						double dValue = Double.Parse(requestedValueStr, System.Globalization.NumberFormatInfo.InvariantInfo);
						coreObject = new CoreValueDouble(objectName, dValue, null);
						break;
					case "Float":
						float fValue = Single.Parse(requestedValueStr, System.Globalization.NumberFormatInfo.InvariantInfo);
						coreObject = new CoreValueFloat(objectName, fValue, null);
						break;
					case "Bool":
						bool bValue = Util.ParseBool(requestedValueStr);
						coreObject = new CoreValueBool(objectName, bValue, null);
						break;
					case "Int":
						int iValue;

						// "0x", "#" and decimal forms are accepted; Convert.ToInt32 with base 16
						// accepts the "0x" prefix itself.
						if ( requestedValueStr.StartsWith("0x") )		// A hex value
						{
							iValue = Convert.ToInt32(requestedValueStr, 16);
						}
						else if (requestedValueStr.StartsWith("#"))		// A CSS hex value
						{
							string valStr = requestedValueStr.Substring(1);
							iValue = Convert.ToInt32(valStr, 16);
						}
						else											// Plain old decimal
						{
							// Parsed with the current culture, unlike Double and Float, which use
							// invariant formatting.
							iValue = Int32.Parse(requestedValueStr);
						}
						coreObject = new CoreValueInt(objectName, iValue, null);
						break;
					case "Long":
						Int64 i64Value = Int64.Parse(requestedValueStr);
						coreObject = new CoreValueLong(objectName, i64Value, null);
						break;
					case "Color":
						coreObject = new CoreValueColor(objectName, requestedValueStr, null);
						break;
					case "String":
						coreObject = new CoreValueString(objectName, requestedValueStr, null);
						break;
					default:
						throw( new XmlParserException(r) );
					}
				}
			}
			catch ( System.Exception e )
			{
				Trace.Debug( e.Message );
				throw( new XmlParserException(r) );
			}
			return coreObject;
		}

		/// <summary>
		/// Only these type names open a new part scope for Part: references.
		/// </summary>
		public static bool IsPartType( string typeName)
		{
            switch (typeName)
            {
                case "Part":
                case "SliderPart":
                case "BarGraphPart":
                case "SwitchPart":
                case "CircularGaugePart":
                    return true;
            }
            return false;
		}

		// Part stack management
        static Stack<CoreStruct> partsStack = new Stack<CoreStruct>();

		public static void AddPart(CoreStruct partObject)
		{
            partsStack.Push(partObject);
		}

		/// <summary>
		/// Must follow each top-level parse so a stale part does not leak into the next one.
		/// </summary>
		public static void RemoveAllParts()
		{
            partsStack.Clear();
		}
	}

};	// End namespace
