// Example program for part 031: a COM client of CabLibCom.Cab (through ICab) packs a folder into a
// cab file, unpacks the cab file into another folder and prints the files unpacked.
//   CabLibCom.Example <folder> <cab file> <folder to unpack into>
using System;
using System.IO;

namespace CabLibCom.Example
{
    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length != 3)
            {
                Console.Error.WriteLine("usage: CabLibCom.Example <folder> <cab file> <folder to unpack into>");
                return 1;
            }
            ICab oCab = new Cab();
            oCab.CompressFolder(args[1], args[0]);
            oCab.DecompressFolder(args[1], args[2]);
            foreach (string strFile in Directory.GetFiles(args[2], "*", SearchOption.AllDirectories))
                Console.WriteLine(strFile);
            return 0;
        }
    }
}
