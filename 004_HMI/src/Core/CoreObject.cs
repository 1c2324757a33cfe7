using System;
using System.Collections.Generic;
using HMI.Utils;

namespace HMI.Core
{
    /**
     * Base class for all CoreObjects
     */ 

    public abstract class CoreObject
    {
        #region Delegates/Events

        /// <summary>
        /// Raised with EventArgs.Empty; listeners learn what changed only from the sender.
        /// </summary>
        public delegate void ChangedEventHandler(object sender, EventArgs e);
        public event ChangedEventHandler Changed;
        public virtual void FireChanged()
        {
            if (Changed != null)
            {
                Changed(this, EventArgs.Empty);
            }
        }


        #endregion

        /**
         *  Find object under this one by namePath
         *  For example, if you have obj tree:
         *  
         *     Widget w1
         *     {
         *        CoreStruct properties
         *        {
         *          float left = 12;
         *          float cx = 34;
         *        }
         *        
         *        string type = "rectangle";
         *      }
         *      
         *     Widget w2
         *     {
         *          CoreStruct properties
         *           {
         *             float left = 12;
         *             float cx = 34;
         *           }
         *     }
         *     
         *  and you want to get the metadata for (w1.properties.cx), 
         *  FindObject("properties.cx") would return CoreValue cx
         *  
         *  Namepath can also be an array index, like 
         *  FindObject("properties[12]")
         *  
         *  That is, array notation works exactly the same as dotted names
         *  
         */

        public CoreObject FindObject(string namePath)
        {
            // A null path finds nothing instead of throwing.
            if (namePath == null)
            {
                return null;
            }
            // Dots and brackets both split the path, so "properties[12]" and "properties.12" give
            // the same list; RemoveEmptyEntries drops the empty piece left by "]." or a trailing
            // "]".
            char[] delimitors = {'.', '[', ']'};
            string[] namePathArray = namePath.Split(delimitors, StringSplitOptions.RemoveEmptyEntries);

            List<string> namePathList = new List<string>(namePathArray);

            return (FindObject(namePathList));
        }

        /**
         *   Recursive helper search function called by FindObject
         */

        public virtual CoreObject FindObject(List<string> namePathList)
        {
            // base case, leave this in base class - no children
            return null;
        }


        public CoreObject(string name, string type, CoreObject parent=null)
        {
            Name = name;
            Type = type;
            Parent = parent;
            // Every object starts outside any transaction.
            TransactionDepth = 0;
        }

        #region public properties
        public CoreObject Parent { get; set; }

        public virtual string Name { get; set;  }
        public virtual string Type { get; set; }

        #endregion

        #region Transaction Related Members
        /// <summary>
        /// Counts nested BeginTransaction calls; only CoreStruct changes it.
        /// </summary>
        protected int TransactionDepth { get; set; }
        public bool IsInTransaction
        {
            get
            {
                return TransactionDepth > 0;
            }
        }
        #endregion

        /**
         *   Debugging method to convert a (possibly complex) object 
         *   to string
         */

        public abstract string DebugString();

       
    }
}
