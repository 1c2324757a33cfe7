using System;
using System.IO;
using FenriRa;

// Does the host's part through DrawEngine: loads the part XML file named on the command line,
// changes a value, checks the part, moves its image path and deletes it, printing each result.
class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 1)
        {
            Console.WriteLine("usage: HmiExample <part.xml> [property-path value]");
            return 2;
        }
        string path = args[0];
        string property = args.Length > 2 ? args[1] : "Children[5].Variable";
        string value = args.Length > 2 ? args[2] : "30";
        DrawEngine engine = new DrawEngine();
        string imagePath = Path.GetDirectoryName(Path.GetFullPath(path));

        Console.WriteLine("CreatePartFromXML: " + engine.CreatePartFromXML(1, Path.GetFileNameWithoutExtension(path), File.ReadAllText(path), imagePath));
        Console.WriteLine("PartPropertyChange " + property + " = " + value + ": " + engine.PartPropertyChange(1, property, value));
        Console.WriteLine("DoesPartExist: " + engine.DoesPartExist(1));
        string current;
        Console.WriteLine("GetPartImagePath: " + engine.GetPartImagePath(1, out current) + " " + current);
        engine.SetPartImagePath(1, Path.Combine(imagePath, "images"));
        engine.GetPartImagePath(1, out current);
        Console.WriteLine("SetPartImagePath: " + current);
        Console.WriteLine("DeletePart: " + engine.DeletePart(1));
        Console.WriteLine("DoesPartExist: " + engine.DoesPartExist(1));
        return 0;
    }
}
