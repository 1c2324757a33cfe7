using System;
using System.Collections.Generic;
using HMI.Utils;

namespace HMI.Core {

    /// <summary>
    /// A CoreObject containing an array (or list) of other CoreObjects.
    /// </summary>
    public class CoreArray : CoreObject {

        public List<CoreObject> elements;

        /// <summary>
        /// Gets the number of elements in the list
        /// </summary>
        public int Count { get { return elements.Count; } }

        /// <summary>
        /// Constructs an empty CoreArray instance
        /// </summary>
        /// <param name="name">Element name</param>
        public CoreArray(string name, CoreObject parent = null) : base(name, "Array", parent) {

            elements = new List<CoreObject>();
            
        }

        /// <summary>
        /// Lets you access items as if the CoreArray was an
        /// ordinary array.
        /// Returns the CoreObject in this list at index i.
        /// </summary>
        /// <value>The CoreObject at i.</value>
        public CoreObject this[int i] {
            get {
                return elements[i];
            }
            set {
                try {
                    // An index outside 0..Count-1 makes the assignment throw, and a null value is
                    // refused before it is stored; the catch traces and rethrows, and the list
                    // never grows through the indexer.
                    if (value == null)
                        throw new ArgumentNullException("value");
                    bool indexExists = (i < Count && i >= 0);
                    if (indexExists) {
                        // The replaced element is detached first, so it no longer names this array
                        // as its parent.
                        if (elements[i] != null)
                            elements[i].Parent = null;

                        elements[i] = value;
                    } else {
                        elements[i] = value;
                    }
                    value.Parent = this;
                } catch (Exception) {
                    Trace.Debug("Invalid array index " + i);
                    throw;
                }
            }
        }

        public void AppendElement(CoreObject newElement) {
            elements.Add(newElement);
            // Parent is set after the add, so a null element is stored but then throws here.
            newElement.Parent = this;
        }

        public void RemoveElement(CoreObject elementToRemove) {
            // With an element not in the list, IndexOf returns -1 and RemoveAt throws before
            // Parent is touched.
            int indexOfElement = elements.IndexOf(elementToRemove);
            elements.RemoveAt(indexOfElement);
            elementToRemove.Parent = null;
        }

        public void RemoveElementAt(int index) {
            CoreObject elementAtPosition = elements[index];
            elements.RemoveAt(index);
            elementAtPosition.Parent = null;
        }

        /// <summary>
        /// finds a CoreObject by searching the tree starting from this object.
        /// </summary>
        /// <returns>The found CoreObject, or null if it cannot be found</returns>
        /// <param name="namePathList">A list of object names in the objects namespace, representing the path to the object being searched</param>
        public override CoreObject FindObject(List<string> namePathList) {
            CoreObject foundObject = null;
            int requestedIndex;
            // try parsing the first component of the path as an int.
            if (int.TryParse(namePathList[0], out requestedIndex)) {
                    // A numeric first segment is always taken as a position, never as a name; an
                    // out-of-range number finds nothing.
                    if (requestedIndex >= 0 && requestedIndex < Count)
                        foundObject = this[requestedIndex];
            }
            else {
                // try to find 'namePathList[0]' in list elements
                for (int i = 0; i < elements.Count; i++) {
                    // The first element whose Name matches exactly wins; later duplicates are
                    // never reached.
                    if (elements[i].Name == namePathList[0]) {
                        foundObject = elements[i];
                        break;
                    }
                }
            }
            if (foundObject != null) {
                // found the requested object...
                namePathList.RemoveAt(0);
                // More segments remain, so the search continues inside the found child; that child
                // may return null.
                if (namePathList.Count >= 1) {
                    //...but hasn't found the right object yet.
                    foundObject = foundObject.FindObject(namePathList);
                }
                return foundObject;
            }
            else {
                return null;
            }
        }

        /// <summary>
        /// Sets the values of this CoreArray directly to an array of ints
        /// </summary>
        /// <param name="values">Values.</param>
        public void AppendIntValues(int[] values){
            for (int index = 0; index < values.Length; index++) {
                // Each element is named after its position, "0", "1", ..., so FindObject can reach
                // it by index or by that name; appending to a non-empty array repeats names
                // already in use.
                CoreValue cvalue = new CoreValueInt(index.ToString(), values[index], this);
                AppendElement(cvalue);
            }
        }

        /// <summary>
        /// Sets the values of this CoreArray directly to an array of longs
        /// </summary>
        /// <param name="values">Values.</param>
        public void AppendLongValues(long[] values){
            for (int index = 0; index < values.Length; index++) {
                CoreValue cvalue = new CoreValueLong(index.ToString(), values[index], this);
                AppendElement(cvalue);
            }
        }

        /// <summary>
        /// Sets the values of this CoreArray directly to an array of floats
        /// </summary>
        /// <param name="values">Values.</param>
        public void AppendFloatValues(float[] values){
            for (int index = 0; index < values.Length; index++){
                CoreValue cvalue = new CoreValueFloat(index.ToString(), values[index], this);
                AppendElement(cvalue);
            }
        }

        /// <summary>
        /// Sets the values of this CoreArray directly to an array of doubles
        /// </summary>
        /// <param name="values">Values.</param>
        public void AppendDoubleValues(double[] values){
            for (int index = 0; index < values.Length; index++){
                CoreValue cvalue = new CoreValueDouble(index.ToString(), values[index], this);
                AppendElement(cvalue);
            }
        }

        /// <summary>
        /// Sets the values of this CoreArray directly to an array of bools
        /// </summary>
        /// <param name="values">Values.</param>
        public void AppendBoolValues(bool[] values){
            for (int index = 0; index < values.Length; index++){
                CoreValue cvalue = new CoreValueBool(index.ToString(), values[index], this);
                AppendElement(cvalue);
            }
        }

        /// <summary>
        /// Gets all the elements in this CoreArray as if they are ints.
        /// </summary>
        /// <returns>The values as int array.</returns>
        public int[] GetValuesAsIntArray() {
            try {
                int[] values = new int[Count];
                for (int i = 0; i < Count; i++) {
                    // Any element that is not a CoreValue makes the whole result null rather than
                    // a partial array; an empty array yields an empty result.
                    CoreValue thecv = (CoreValue)elements[i];
                    values[i] = thecv.ValueAsInt();
                }
                return values;
            } catch (InvalidCastException) {
                return null;
            }
        }

        /// <summary>
        /// Gets all the elements in this CoreArray as if they are longs.
        /// </summary>
        /// <returns>The values as long array.</returns>
        public long[] GetValuesAsLongArray() {
            try {
                long[] values = new long[Count];
                for (int i = 0; i < Count; i++) {
                    CoreValue thecv = (CoreValue)elements[i];
                    values[i] = thecv.ValueAsLong();
                }
                return values;
            } catch (InvalidCastException) {
                return null;
            }
        }

        /// <summary>
        /// Gets all the elements in this CoreArray as if they are floats.
        /// </summary>
        /// <returns>The values as float array.</returns>
        public float[] GetValuesAsFloatArray() {
            try {
                float[] values = new float[Count];
                for (int i = 0; i < Count; i++) {
                    CoreValue thecv = (CoreValue)elements[i];
                    values[i] = thecv.ValueAsFloat();
                }
                return values;
            } catch (InvalidCastException) {
                return null;
            }
        }


        /// <summary>
        /// Gets all the elements in this CoreArray as if they are doubles.
        /// </summary>
        /// <returns>The values as double array.</returns>
        public double[] GetValuesAsDoubleArray() {
            try {
                double[] values = new double[Count];
                for (int i = 0; i < Count; i++) {
                    CoreValue thecv = (CoreValue)elements[i];
                    values[i] = thecv.ValueAsDouble();
                }
                return values;
            } catch (InvalidCastException) {
                return null;
            }
        }

        /// <summary>
        /// Gets all the elements in this CoreArray as if they are booleans.
        /// </summary>
        /// <returns>The values as bool array.</returns>
        public bool[] GetValuesAsBoolArray() {
            try {
                bool[] values = new bool[Count];
                for (int i = 0; i < Count; i++) {
                    CoreValue thecv = (CoreValue)elements[i];
                    values[i] = thecv.ValueAsBool();
                }
                return values;
            } catch (InvalidCastException) {
                return null;
            }
        }

        public override string DebugString() {
            // Example: an array named "pts" with two ints gives "Array[2] pts = [" then each item
            // indented by 4, joined by ",\n", then "]".
            string itemList = $"{Type}[{Count}] {Name} = [\n";
            for (int i = 0; i < Count; i++) {
                string itemStr = elements[i].ToString();
                itemStr = Util.IndentLines(itemStr, 4);
                itemList += $"{itemStr}";
                if (i < Count - 1)
                    itemList += ",\n";
            }
            itemList += "]";
            return itemList;
        }
    }
}
