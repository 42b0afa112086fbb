#pragma warning disable CS1591


using System;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ObnoDex
{

    public class PacContainers
    {
    }

    public class HeaderInformation
    {
        // The file type: EPK8, HSPC, EPAC, PACH or SHDC
        public string PackageType;
        // Length of the file header
        public long HeaderLength;
        // Length of the file list
        public long FileListLength;
        // Length of the entire file
        public long GameFileLength;
        // Number of files in the header
        public long FileCount;
        // Results of this header read (unpacking success or failure)
        public Exception ReadError;

        public HeaderInformation()
        {
            ReadError = null;
        }

    }

    public class PachDirectory
    {
        // Directory name in the .epk package
        public string DirectoryName;
        // Number of files in the directory
        public string FileCount;
        // Files in the directory
        public PachInformation[] PacFiles;
    }

    // Information for a given .pac file
    public class PachInformation
    {
        // Name of the container in the list
        public string Name;
        // Offset of the container's data in the file
        public long Offset;
        // Length of the container in bytes
        public long Length;
        // Contents of the container, if they can be determined
        public PartInformation[] PachParts;
    }

    // Data sections within PACH files
    public class PartInformation
    {
        // Part name (first 32 bits of the part's entry in the part list)
        public string Name;
        // Offset of the part's data in the file
        public long Offset;
        // Length of the part data in the file
        public long Length;
    }
}

namespace ObnoDex
{
    public class PacHandler
    {

        // File currently being read
        static BinaryReader FileReader;
        // Information for the .epk being read
        static HeaderInformation FileHeader;
        static long FileLength;

        // A listing of the containers in the .epk package, in the order they'll be written
        static PachInformation[] PachFileList;
        // A listing of .pac directories in the file, if the container is an epk.
        static PachDirectory[] PachDirectoryList;


        public static object ReturnPachFile(string FilePath, int Count)
        {
            if (OpenPacFile(FilePath) == null || PachFileList.Length <= Count || PachFileList[Count] == null) // Make sure the file could be opened, and that the specified container exists
            {
                FileReader.Close();
                return null;
            }
            FileReader.BaseStream.Seek(PachFileList[Count].Offset, SeekOrigin.Begin);
            byte[] TempData = FileReader.ReadBytes(ReadableLength(PachFileList[Count].Length));
            FileReader.Close();
            return TempData;

        }

        public static object ReturnPachFile(string FilePath, string Name)
        {
            if (OpenPacFile(FilePath) == null ) // Make sure the file could be opened
            {
                return null;
            }
            PachInformation SentPach = FindPach(Name);
            if (SentPach == null)
            {
                FileReader.Close();
                return null;
            }
            FileReader.BaseStream.Seek(SentPach.Offset, SeekOrigin.Begin);
            byte[] TempData = FileReader.ReadBytes(ReadableLength(SentPach.Length));
            FileReader.Close();
            return TempData;

        }

        public static object ReturnDataPart(string FilePath, int DataCount)
        {
            if (OpenPacFile(FilePath) == null ) // Make sure the file could be opened
            {
                return null;
            }

            if (PachFileList[0] == null)
            {
                MessageBox.Show("no pach in list");
            }
            return ReadPart(PachFileList[0], DataCount);
        }

        public static object ReturnDataPart(string FilePath, string DataName)
        {
            if (OpenPacFile(FilePath) == null ) // Make sure the file could be opened
            {
                return null;
            }
            return ReadPart(PachFileList[0], DataName);

        }

        public static object ReturnDataPart(string FilePath, int DataCount, int PachCount)
        {
            if (OpenPacFile(FilePath) == null  || PachFileList.Length <= PachCount || PachFileList[PachCount] == null) // Make sure the file could be opened, and that the specified container exists
            {
                FileReader.Close();
                return null;
            }
            return ReadPart(PachFileList[PachCount], DataCount);

        }

        public static object ReturnDataPart(string FilePath, string DataName, int PachCount)
        {
            if (OpenPacFile(FilePath) == null || PachFileList.Length <= PachCount || PachFileList[PachCount] == null) // Make sure the file could be opened, and that the specified container exists
            {
                FileReader.Close();
                return null;
            }
            return ReadPart(PachFileList[PachCount], DataName);

        }

        public static object ReturnDataPart(string FilePath, int DataCount, string PachName)
        {
            if (OpenPacFile(FilePath) == null) // Make sure the file could be opened
            {
                return null;
            }
            return ReadPart(FindPach(PachName), DataCount);
        }

        public static object ReturnDataPart(string FilePath, string DataName, string PachName)
        {
            if (OpenPacFile(FilePath) == null) // Make sure the file could be opened
            {
                return null;
            }
            return ReadPart(FindPach(PachName), DataName);
        }

        // The container of the open file with the given name, or null
        private static PachInformation FindPach(string PachName)
        {
            foreach (PachInformation SentPach in PachFileList)
            {
                if (SentPach != null && Operators.CompareString(SentPach.Name, PachName, false) == 0)
                {
                    return SentPach;
                }
            }
            return null;
        }

        // Read a part of the given container; null when the container or the part isn't there
        private static object ReadPart(PachInformation Pach, int DataCount)
        {
            if (Pach == null || Pach.PachParts == null || Pach.PachParts.Length <= DataCount || Pach.PachParts[DataCount] == null)
            {
                FileReader.Close();
                return null;
            }
            FileReader.BaseStream.Seek(Pach.Offset + Pach.PachParts[DataCount].Offset, SeekOrigin.Begin);
            byte[] TempData = FileReader.ReadBytes(ReadableLength(Pach.PachParts[DataCount].Length));
            FileReader.Close();
            return TempData;
        }

        private static object ReadPart(PachInformation Pach, string DataName)
        {
            if (Pach != null && Pach.PachParts != null)
            {
                for (int i = 0; i < Pach.PachParts.Length; i++)
                {
                    if (Operators.CompareString(Pach.PachParts[i].Name, DataName, false) == 0)
                    {
                        return ReadPart(Pach, i);
                    }
                }
            }
            FileReader.Close();
            return null;
        }


        /* Primary methods */
        // OpenPacFile: Open a .pac file and get a list of where the files are
        public static object OpenPacFile(string FilePath)
        {
            FileReader?.Close(); // A listing leaves the last file open
            FileReader = new BinaryReader(File.Open(FilePath, FileMode.Open, FileAccess.Read)); // Open the .pac file
            FileLength = FileReader.BaseStream.Length; // Get the file's total length

            FileHeader = ReadHeader(); // Try getting the header of the .epk package
            // The package type was supported, try unpacking
            if (Operators.CompareString(FileHeader.PackageType, "EPK8", false) == 0)
            {
                return UnpackEpk8();
            }
            else if (Operators.CompareString(FileHeader.PackageType, "HSPC", false) == 0)
            {
                return UnpackHSPC();
            }
            else if (Operators.CompareString(FileHeader.PackageType, "EPAC", false) == 0)
            {
                return UnpackEPAC();
            }
            else if (Operators.CompareString(FileHeader.PackageType, "PACH", false) == 0)
            {
                return UnpackPACH();

            }
            else if (Operators.CompareString(FileHeader.PackageType, "SHDC", false) == 0)
            {
                return UnpackSHDC();

            }

            // The file was long enough to read the header, but was the wrong type
            else
            {
                FileReader.Close();
                return null;
            }
        }

        /* Header Stuff */
        // Get information from the open file's header, and return it in ObnoDex.HeaderInformation
        public static HeaderInformation ReadHeader()
        {
            HeaderInformation NewHeader = new HeaderInformation(); // Prepare the ObnoDex.HeaderInformation to be filled
            NewHeader.PackageType = new string(FileReader.ReadChars(4));
            NewHeader.GameFileLength = FileReader.BaseStream.Length;

            // The datatype is EPK8 or EPAC
            if (Operators.CompareString(NewHeader.PackageType, "EPAC", false) == 0 || Operators.CompareString(NewHeader.PackageType, "EPK8", false) == 0)
            {
                NewHeader.HeaderLength = 0x4000;
                NewHeader.FileListLength = FileReader.ReadUInt32();
                NewHeader.GameFileLength = FileReader.ReadUInt32();
                FileReader.BaseStream.Seek(0x38, SeekOrigin.Begin);
                NewHeader.FileCount = FileReader.ReadUInt32();
                // The datatype is HSPC
            }
            else if (Operators.CompareString(NewHeader.PackageType, "HSPC", false) == 0)
            {
                NewHeader.HeaderLength = 0x1800;
                FileReader.BaseStream.Seek(0x18, SeekOrigin.Begin);
                NewHeader.FileListLength = FileReader.ReadUInt32();
                FileReader.BaseStream.Seek(0x38, SeekOrigin.Begin);
                NewHeader.FileCount = FileReader.ReadUInt32();
                NewHeader.GameFileLength = FileReader.ReadUInt32();
            }
            else if (Operators.CompareString(NewHeader.PackageType, "PACH", false) == 0)
            {
                NewHeader.FileCount = 1;
                NewHeader.HeaderLength = 0;
                NewHeader.FileListLength = 0;
            }
            else if (Operators.CompareString(NewHeader.PackageType, "SHDC", false) == 0)
            {
                NewHeader.FileCount = 1;
                NewHeader.HeaderLength = 0;
                NewHeader.FileListLength = 0;
            }
            return NewHeader;

        }

        public static object UnpackEpk8()
        {
            int pacDirectoryEntryLength = 0;
            int DirectoryPosition = 0;

            // Create the .pac file list
            PachDirectoryList = new PachDirectory[1];
            FileReader.BaseStream.Seek(0x800, SeekOrigin.Begin);
            while (pacDirectoryEntryLength < FileHeader.FileListLength - 1)
            {
                // This isn't the first directory in the epk, grow the PachDirectoryList by one entry
                if (pacDirectoryEntryLength != 0)
                {
                    PachDirectoryList = (PachDirectory[])Utils.CopyArray(PachDirectoryList, new PachDirectory[PachDirectoryList.Length + 1]);
                }

                PachDirectoryList[DirectoryPosition] = new PachDirectory();
                PachDirectoryList[DirectoryPosition].DirectoryName = new string(FileReader.ReadChars(4));
                FileReader.BaseStream.Seek(2, SeekOrigin.Current);
                PachDirectoryList[DirectoryPosition].FileCount = Conversions.ToString(FileReader.ReadUInt16());
                FileReader.BaseStream.Seek(4, SeekOrigin.Current);
                CheckEntryCount(Conversions.ToLong(PachDirectoryList[DirectoryPosition].FileCount), 16L);
                PachDirectoryList[DirectoryPosition].PacFiles = new PachInformation[Conversions.ToInteger(PachDirectoryList[DirectoryPosition].FileCount)];

                for (int j = 0, loopTo1 = (int)Math.Round(Conversions.ToDouble(PachDirectoryList[DirectoryPosition].FileCount) - 1d); (j <= loopTo1); j++)
                {
                    PachDirectoryList[DirectoryPosition].PacFiles[j] = new PachInformation();
                    PachDirectoryList[DirectoryPosition].PacFiles[j].Name = new string(FileReader.ReadChars(8));
                    PachDirectoryList[DirectoryPosition].PacFiles[j].Offset = FileReader.ReadUInt32() * 0x800L + FileHeader.HeaderLength;
                    PachDirectoryList[DirectoryPosition].PacFiles[j].Length = FileReader.ReadUInt32() * 0x100L;
                    long ListPosition = FileReader.BaseStream.Position;
                    PachDirectoryList[DirectoryPosition].PacFiles[j].PachParts = GetPachParts(PachDirectoryList[DirectoryPosition].PacFiles[j]);
                    FileReader.BaseStream.Seek(ListPosition, SeekOrigin.Begin);
                }

                DirectoryPosition++;
                pacDirectoryEntryLength = (int)Math.Round(pacDirectoryEntryLength + (12d + Conversions.ToDouble(PachDirectoryList[DirectoryPosition - 1].FileCount) * 16d));

            }

            // The PachDirectoryList is now made in memory, make a flat list of all the files in the directories
            PachFileList = new PachInformation[1];
            foreach (PachDirectory SentDirectory in PachDirectoryList)
            {
                foreach (PachInformation SentPach in SentDirectory.PacFiles)
                {
                    if (PachFileList[0] == null)
                    {
                        PachFileList = new PachInformation[1];
                        PachFileList[0] = SentPach;
                    }
                    else
                    {
                        PachFileList = (PachInformation[])Utils.CopyArray(PachFileList, new PachInformation[PachFileList.Length + 1]);
                        PachFileList[PachFileList.Length - 1] = SentPach;
                    }
                }
            }

            return PachDirectoryList;

        }

        // Unlike UnpackEpk8, HSPC has no directories, and the header length is not added to the offsets
        public static object UnpackHSPC()
        {
            // Each name entry is 20 bytes in length, each offset entry 12 bytes
            CheckEntryCount(FileHeader.FileCount, 12L);
            PachFileList = new PachInformation[(int)FileHeader.FileCount];
            for (int fileEntry = 0; fileEntry <= FileHeader.FileCount - 1; fileEntry++)
            {

                PachFileList[fileEntry] = new PachInformation();
                // Read the first datatype of the file list, where the name will be stored(in a 16- character, 8-byte hexadecimal format)
                FileReader.BaseStream.Seek(0x800, SeekOrigin.Begin);
                FileReader.BaseStream.Seek(fileEntry * 20, SeekOrigin.Current);
                PachFileList[fileEntry].Name = (Conversion.Hex(FileReader.ReadUInt64())).ToUpper();
                // Read the second datatype of the file list, which you store the file length and offset in independently (4 bytes each)
                FileReader.BaseStream.Seek(0x1000, SeekOrigin.Begin);
                FileReader.BaseStream.Seek(fileEntry * 12, SeekOrigin.Current);
                PachFileList[fileEntry].Offset = FileReader.ReadUInt32() * 0x800L;
                PachFileList[fileEntry].Length = FileReader.ReadUInt32() * 0x100L;
                PachFileList[fileEntry].PachParts = GetPachParts(PachFileList[fileEntry]);
            }
            return PachFileList;
        }

        public static object UnpackEPAC()
        {
            int directoryEntryLength = 0;
            int DirectoryPosition = 0;

            // Create the .pac file list
            PachDirectoryList = new PachDirectory[1];
            FileReader.BaseStream.Seek(0x800, SeekOrigin.Begin);
            while (directoryEntryLength < FileHeader.FileListLength - 1)
            {
                // This isn't the first directory in the epk, grow the PachDirectoryList by one entry
                if (directoryEntryLength != 0)
                {
                    PachDirectoryList = (PachDirectory[])Utils.CopyArray(PachDirectoryList, new PachDirectory[PachDirectoryList.Length + 1]);
                }

                PachDirectoryList[DirectoryPosition] = new PachDirectory();
                PachDirectoryList[DirectoryPosition].DirectoryName = new string(FileReader.ReadChars(4));
                PachDirectoryList[DirectoryPosition].FileCount = Conversions.ToString(FileReader.ReadUInt32() / 3d);
                FileReader.BaseStream.Seek(4, SeekOrigin.Current);
                CheckEntryCount(Conversions.ToLong(PachDirectoryList[DirectoryPosition].FileCount), 12L);
                PachDirectoryList[DirectoryPosition].PacFiles = new PachInformation[Conversions.ToInteger(PachDirectoryList[DirectoryPosition].FileCount)];

                for (int j = 0, loopTo1 = (int)Math.Round(Conversions.ToDouble(PachDirectoryList[DirectoryPosition].FileCount) - 1d); (j <= loopTo1); j++)
                {
                    PachDirectoryList[DirectoryPosition].PacFiles[j] = new PachInformation();
                    PachDirectoryList[DirectoryPosition].PacFiles[j].Name = new string(FileReader.ReadChars(4));
                    PachDirectoryList[DirectoryPosition].PacFiles[j].Offset = FileReader.ReadUInt32() * 0x800L + FileHeader.HeaderLength;
                    PachDirectoryList[DirectoryPosition].PacFiles[j].Length = FileReader.ReadUInt32() * 0x100L;
                    long ListPosition = FileReader.BaseStream.Position;
                    PachDirectoryList[DirectoryPosition].PacFiles[j].PachParts = GetPachParts(PachDirectoryList[DirectoryPosition].PacFiles[j]);
                    FileReader.BaseStream.Seek(ListPosition, SeekOrigin.Begin);
                }

                DirectoryPosition++;
                directoryEntryLength = (int)Math.Round(directoryEntryLength + (12d + Conversions.ToDouble(PachDirectoryList[DirectoryPosition - 1].FileCount) * 12d));

            }

            // The PachDirectoryList is now made in memory, make a flat list of all the files in the directories
            PachFileList = new PachInformation[1];
            foreach (PachDirectory SentDirectory in PachDirectoryList)
            {
                foreach (PachInformation SentPach in SentDirectory.PacFiles)
                {
                    if (PachFileList[0] == null)
                    {
                        PachFileList = new PachInformation[1];
                        PachFileList[0] = SentPach;
                    }
                    else
                    {
                        PachFileList = (PachInformation[])Utils.CopyArray(PachFileList, new PachInformation[PachFileList.Length + 1]);
                        PachFileList[PachFileList.Length - 1] = SentPach;
                    }
                }
            }

            return PachDirectoryList;

        }

        public static object UnpackPACH()
        {
            PachFileList = new PachInformation[1];
            PachFileList[0] = new PachInformation();
            PachFileList[0].Name = "";
            PachFileList[0].Offset = 0L;

            FileReader.BaseStream.Seek(0L, SeekOrigin.Begin);
            PachFileList[0].Length = FileReader.BaseStream.Length;
            PachFileList[0].PachParts = GetPachParts(PachFileList[0]);
            return PachFileList;
        }

        public static object UnpackSHDC()
        {
            PachFileList = new PachInformation[1];
            PachFileList[0] = new PachInformation();
            PachFileList[0].Name = "";
            PachFileList[0].Offset = 0L;

            FileReader.BaseStream.Seek(0L, SeekOrigin.Begin);
            PachFileList[0].Length = FileReader.BaseStream.Length;
            PachFileList[0].PachParts = GetPachParts(PachFileList[0]);
            return PachFileList;
        }

        public static PartInformation[] GetPachParts(PachInformation SentPach)
        {
            FileReader.BaseStream.Seek(SentPach.Offset, SeekOrigin.Begin);
            var PachParts = default(PartInformation[]);

            string PachType;
            PachType = new string(FileReader.ReadChars(4));

            if (Operators.CompareString(PachType, "PACH", false) == 0)
            {
                long partCount = FileReader.ReadUInt32();
                CheckEntryCount(partCount, 12L);
                PachParts = new PartInformation[(int)partCount];

                for (int i = 0; i < PachParts.Length; i++)
                {
                    PachParts[i] = new PartInformation();
                    PachParts[i].Name = Conversion.Hex(FileReader.ReadUInt32());
                    PachParts[i].Offset = FileReader.ReadUInt32() + 0x8L + 0xcL * PachParts.Length;
                    PachParts[i].Length = FileReader.ReadUInt32();

                }
            }
            else if (Operators.CompareString(PachType, "SHDC", false) == 0) // Is a container with contents we can display, parse the file name and offset table
            {
                FileReader.BaseStream.Seek(SentPach.Offset + 0x1cL, SeekOrigin.Begin);
                int nameTableOffset = (int)FileReader.ReadUInt32();
                int partCount = (int)Math.Round((int)FileReader.ReadUInt32() / 16d - 1d) + 1;

                FileReader.BaseStream.Seek(SentPach.Offset + nameTableOffset, SeekOrigin.Begin);
                CheckEntryCount(partCount, 16L);
                PachParts = new PartInformation[partCount];
                for (var i = 0; i <= PachParts.Length - 1; i++)
                {
                    PachParts[i] = new PartInformation();
                    PachParts[i].Name = Conversion.Hex(FileReader.ReadUInt32());
                    PachParts[i].Offset = FileReader.ReadUInt32();
                    PachParts[i].Length = (long)FileReader.ReadUInt64();
                }
            }

            return PachParts;
        }

        // Make sure a table of Count entries of EntryLength bytes fits in the rest of the file
        private static void CheckEntryCount(long Count, long EntryLength)
        {
            if (Count < 0 || Count * EntryLength > FileReader.BaseStream.Length - FileReader.BaseStream.Position)
            {
                FileReader.Close();
                throw new EndOfStreamException();
            }
        }

        // Number of bytes that can be read for a section of the given length from the current position
        private static int ReadableLength(long Length)
        {
            long remaining = FileReader.BaseStream.Length - FileReader.BaseStream.Position;
            return (int)Math.Max(0L, Math.Min(Math.Min(Length, remaining), int.MaxValue));
        }

    }

}
