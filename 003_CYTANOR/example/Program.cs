/*
 * Imports through one ParserEngine, then reads the storage back only through its lookups: type
 * names lead to GetDataType by name, member and tag type indexes to GetDataType by index, and tag
 * keys to GetTag. Output is printed even when the import reports false; the exit code is 0 on
 * success, 1 on a failed import and 2 without an argument.
 */
using System;
using System.Collections;
using CYTANOR;

// Imports the .L5K file named on the command line into a DriverStorage and prints the storage:
// name, PLC version, data types with their members, tags with scope, type and alias flag, scopes.
class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 1)
        {
            Console.WriteLine("usage: L5kExample <file.L5K>");
            return 2;
        }
        DriverStorage storage = new DriverStorage();
        bool imported = new ParserEngine(storage).ImportFile(args[0]);
        Console.WriteLine("ImportFile: " + imported);
        Console.WriteLine("Name: " + storage.Name + ", PLC version: " + storage.PLCVersion);
        ArrayList names;
        storage.GetDataTypeNames(out names);
        foreach (string name in names)
        {
            DataTypeEntry type = storage.GetDataType(name);
            Console.WriteLine("DATATYPE " + type.Name + (type.Comment != null ? " \"" + type.Comment + "\"" : ""));
            // ArrayDim 0 marks a member that is no array, so only real sizes are printed.
            foreach (SubEntry member in type.SubItems)
                Console.WriteLine("    " + member.Name + " : " + storage.GetDataType((int)member.DataType).Name + (member.ArrayDim != 0 ? "[" + member.ArrayDim + "]" : "")
                    + (member.Comment != null ? " \"" + member.Comment.Replace("\n", "\\n") + "\"" : ""));
        }
        ArrayList keys;
        storage.GetTagNames(out keys);
        // GetTagNames gives null when the storage holds no tags, so the loop falls back to an
        // empty list to avoid a NullReferenceException.
        foreach (string key in keys ?? new ArrayList())
        {
            TagEntry tag = storage.GetTag(key);
            Console.WriteLine("TAG " + tag.ScopeIndex + " " + tag.NameWithArray + " : " + storage.GetDataType(tag.DataType).Name + (tag.IsAlias ? " (alias)" : "")
                + (tag.Comment != null ? " " + string.Join(" | ", tag.Comment.ToArray()).Replace("\n", "\\n") : ""));
        }
        // Numbering starts at 1 because scope index 0 is the controller, so each printed number
        // matches the ScopeIndex of that program's tags.
        int index = 1;
        foreach (Scope scope in storage.ScopeList)
            foreach (string name in scope.Names)
                Console.WriteLine("SCOPE " + index++ + " " + scope.Type + " " + name);
        return imported ? 0 : 1;
    }
}
