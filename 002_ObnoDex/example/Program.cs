/*
 * Prints the package's four-character type tag, then lists its containers and their parts through
 * PacHandler. When given a container, a part and an output file, it also extracts that part. The
 * file is opened twice: once by a BinaryReader, which is disposed before PacHandler reads the same
 * path.
 */
using System;
using System.IO;
using System.Linq;
using ObnoDex;

// Lists a .pac package's containers and parts; given a container and a part (each a name, or an
// index written as #N), writes that part's bytes to a file.
class Program
{
    static int Main(string[] args)
    {
        // Only the listing form (one argument) or the extracting form (four arguments) is
        // accepted.
        if (args.Length != 1 && args.Length != 4)
        {
            Console.WriteLine("Usage: mono ObnoDexExample.exe <file.pac> [<container> <part> <output file>]  (a name, or #index)");
            return 1;
        }
        string FilePath = args[0];
        using (var Reader = new BinaryReader(File.OpenRead(FilePath)))
        {
            Console.WriteLine("Type: " + new string(Reader.ReadChars(4)));
        }
        object Listing = PacHandler.OpenPacFile(FilePath);
        if (Listing == null)
        {
            Console.WriteLine("Not a package of a known type");
            return 1;
        }
        // OpenPacFile returns either a container array or a directory array; flattening the
        // directories in order makes #N count across all of them.
        var Containers = Listing as PachInformation[] ?? ((PachDirectory[])Listing).SelectMany(Directory => Directory.PacFiles).ToArray();
        for (int i = 0; i < Containers.Length; i++)
        {
            Console.WriteLine($"Container {i} '{Containers[i].Name}' offset {Containers[i].Offset} length {Containers[i].Length}");
            // A container whose type has no part table has null parts, so it lists none.
            foreach (PartInformation Part in Containers[i].PachParts ?? new PartInformation[0])
            {
                Console.WriteLine($"  Part '{Part.Name}' offset {Part.Offset} length {Part.Length}");
            }
        }
        if (args.Length == 4)
        {
            // The non-short-circuit & still runs TryParse, but index mode needs both a leading '#'
            // and a number after it; "#abc" is looked up as the name "#abc".
            bool ContainerIndex = args[1].StartsWith("#") & int.TryParse(args[1].TrimStart('#'), out int PachCount);
            bool PartIndex = args[2].StartsWith("#") & int.TryParse(args[2].TrimStart('#'), out int DataCount);
            // Each overload takes the part before the container.
            var Data = (byte[])(ContainerIndex
                ? (PartIndex ? PacHandler.ReturnDataPart(FilePath, DataCount, PachCount) : PacHandler.ReturnDataPart(FilePath, args[2], PachCount))
                : (PartIndex ? PacHandler.ReturnDataPart(FilePath, DataCount, args[1]) : PacHandler.ReturnDataPart(FilePath, args[2], args[1])));
            if (Data == null)
            {
                Console.WriteLine("No such container or part");
                return 1;
            }
            File.WriteAllBytes(args[3], Data);
            Console.WriteLine($"Wrote {Data.Length} bytes to {args[3]}");
        }
        return 0;
    }
}
