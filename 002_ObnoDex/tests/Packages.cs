using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace ObnoDex.Tests
{
    // Builds small .pac packages of each type in the layouts PacHandler reads.
    public static class Packages
    {
        // A PACH container: its parts, named by number, follow a table of name, offset and length.
        public static byte[] Pach(params byte[][] Parts)
        {
            var Table = new List<uint>();
            uint Offset = 0;
            for (int i = 0; i < Parts.Length; i++)
            {
                Table.AddRange(new uint[] { (uint)(0x100 + i), Offset, (uint)Parts[i].Length });
                Offset += (uint)Parts[i].Length;
            }
            return Concat(Encoding.ASCII.GetBytes("PACH"), Words((uint)Parts.Length), Words(Table.ToArray()), Concat(Parts));
        }

        // An SHDC container: the name table at 0x30 names the parts 0x200, 0x201, ...; offsets count from the container's start.
        public static byte[] Shdc(params byte[][] Parts)
        {
            var Header = new byte[0x30];
            Encoding.ASCII.GetBytes("SHDC").CopyTo(Header, 0);
            Words(0x30u, (uint)(Parts.Length * 16)).CopyTo(Header, 0x1c);
            var Table = new List<byte>();
            long Offset = 0x30 + Parts.Length * 16;
            for (int i = 0; i < Parts.Length; i++)
            {
                Table.AddRange(Words((uint)(0x200 + i), (uint)Offset));
                Table.AddRange(BitConverter.GetBytes((ulong)Parts[i].Length));
                Offset += Parts[i].Length;
            }
            return Concat(Header, Table.ToArray(), Concat(Parts));
        }

        // EPK8 or EPAC: one directory "DIR0" at 0x800, containers from 0x4000 on.
        public static byte[] Directory(string Type, string[] Names, params byte[][] Containers)
        {
            bool Epk8 = Type == "EPK8";
            int EntryLength = Epk8 ? 16 : 12;
            var Header = new byte[0x4000];
            Encoding.ASCII.GetBytes(Type).CopyTo(Header, 0);
            Words((uint)(12 + EntryLength * Containers.Length)).CopyTo(Header, 4);
            Words((uint)Containers.Length).CopyTo(Header, 0x38);
            var List = new List<byte>(Encoding.ASCII.GetBytes("DIR0"));
            List.AddRange(Epk8 ? Concat(new byte[2], BitConverter.GetBytes((ushort)Containers.Length), new byte[4]) : Words((uint)Containers.Length * 3, 0));
            var Data = Place(Containers, 0, out uint[] Blocks, out uint[] Lengths);
            for (int i = 0; i < Containers.Length; i++)
            {
                List.AddRange(Encoding.ASCII.GetBytes(Names[i]));
                List.AddRange(Words(Blocks[i], Lengths[i]));
            }
            List.ToArray().CopyTo(Header, 0x800);
            return Concat(Header, Data);
        }

        // HSPC: names at 0x800 (20 bytes each), offsets and lengths at 0x1000 (12 bytes each), containers from 0x1800 on.
        public static byte[] Hspc(ulong[] Names, params byte[][] Containers)
        {
            var Header = new byte[0x1800];
            Encoding.ASCII.GetBytes("HSPC").CopyTo(Header, 0);
            Words((uint)(Containers.Length * 32)).CopyTo(Header, 0x18);
            Words((uint)Containers.Length).CopyTo(Header, 0x38);
            var Data = Place(Containers, 3, out uint[] Blocks, out uint[] Lengths);
            for (int i = 0; i < Containers.Length; i++)
            {
                BitConverter.GetBytes(Names[i]).CopyTo(Header, 0x800 + i * 20);
                Words(Blocks[i], Lengths[i]).CopyTo(Header, 0x1000 + i * 12);
            }
            return Concat(Header, Data);
        }

        // Lays containers out at 0x800 boundaries, from block FirstBlock on; lengths count in 0x100 bytes.
        static byte[] Place(byte[][] Containers, uint FirstBlock, out uint[] Blocks, out uint[] Lengths)
        {
            var Data = new List<byte>();
            Blocks = new uint[Containers.Length];
            Lengths = new uint[Containers.Length];
            for (int i = 0; i < Containers.Length; i++)
            {
                Blocks[i] = FirstBlock + (uint)(Data.Count / 0x800);
                Lengths[i] = (uint)((Containers[i].Length + 0xff) / 0x100);
                Data.AddRange(Containers[i]);
                Data.AddRange(new byte[(0x800 - Data.Count % 0x800) % 0x800]);
            }
            return Data.ToArray();
        }

        public static byte[] Words(params uint[] Values) => Values.SelectMany(BitConverter.GetBytes).ToArray();

        public static byte[] Concat(params byte[][] Pieces) => Pieces.SelectMany(Piece => Piece).ToArray();

        // Pads a container to whole 0x100 blocks, as the tables count it.
        public static byte[] Padded(byte[] Container) => Concat(Container, new byte[(0x100 - Container.Length % 0x100) % 0x100]);

        public static string Write(byte[] Package)
        {
            string FilePath = Path.GetTempFileName();
            File.WriteAllBytes(FilePath, Package);
            return FilePath;
        }
    }
}
