/*
 * Tests PacHandler against packages that Packages builds and writes to temporary files. It checks
 * each format's listing, extraction by index or name, null results for unknown types or missing
 * entries, and exceptions for truncated tables. Most requests are followed by AssertClosed to show
 * the file was released.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using Xunit;
using static ObnoDex.Tests.Packages;

namespace ObnoDex.Tests
{
    public class PacHandlerTests
    {
        static readonly byte[] Part1 = Encoding.ASCII.GetBytes("first part"), Part2 = Encoding.ASCII.GetBytes("second"),
            Part3 = Encoding.ASCII.GetBytes("third one"), Part4 = Encoding.ASCII.GetBytes("fourth");
        /// <summary>
        /// First is a PACH container with 10- and 6-byte parts; Second is an SHDC container with 9-
        /// and 6-byte parts.
        /// </summary>
        static readonly byte[] First = Pach(Part1, Part2), Second = Shdc(Part3, Part4);

        static string Epk8() => Write(Directory("EPK8", new[] { "CONT0000", "CONT0001" }, First, Second));

        static PachInformation[] Containers(object Listing) =>
            Listing as PachInformation[] ?? ((PachDirectory[])Listing).SelectMany(Directory => Directory.PacFiles).ToArray();

        // A request that is done with the file leaves it free for others to write.
        static void AssertClosed(string FilePath) => File.Open(FilePath, FileMode.Open, FileAccess.ReadWrite).Dispose();

        static void AssertParts(PartInformation[] Parts, params (string Name, long Offset, long Length)[] Expected) =>
            Assert.Equal(Expected, Parts.Select(Part => (Part.Name, Part.Offset, Part.Length)).ToArray());

        [Fact]
        public void ListsTheContainersAndPartsOfEachType()
        {
            var Directories = (PachDirectory[])PacHandler.OpenPacFile(Epk8());
            Assert.Equal("DIR0", Directories.Single().DirectoryName);
            var Epk8Containers = Directories[0].PacFiles;
            // First is 48 bytes, so Second starts at the next 0x800 boundary, 0x4800; both lengths
            // round up to one 0x100 block.
            Assert.Equal(new[] { ("CONT0000", 0x4000L, 0x100L), ("CONT0001", 0x4800L, 0x100L) },
                Epk8Containers.Select(Pach => (Pach.Name, Pach.Offset, Pach.Length)).ToArray());
            // The table stores offsets 0 and 10, but the expected offsets count from the container
            // start, past its 4+4+2×12 = 32-byte header.
            AssertParts(Epk8Containers[0].PachParts, ("100", 32, 10), ("101", 42, 6));
            // The SHDC name table starts at 0x30 and holds two 16-byte entries, so the first part
            // begins at 0x50 and the second at 0x50+9.
            AssertParts(Epk8Containers[1].PachParts, ("200", 0x50, 9), ("201", 0x59, 6));

            var Epac = Containers(PacHandler.OpenPacFile(Write(Directory("EPAC", new[] { "AAAA", "BBBB" }, Second, First))));
            Assert.Equal(new[] { ("AAAA", 0x4000L), ("BBBB", 0x4800L) }, Epac.Select(Pach => (Pach.Name, Pach.Offset)).ToArray());
            AssertParts(Epac[1].PachParts, ("100", 32, 10), ("101", 42, 6));

            // HSPC names are 64-bit numbers shown in hexadecimal, and the containers start at
            // block 3 (0x1800).
            var Hspc = (PachInformation[])PacHandler.OpenPacFile(Write(Packages.Hspc(new ulong[] { 0xABCDEF0123, 0x42 }, First, Second)));
            Assert.Equal(new[] { ("ABCDEF0123", 0x1800L, 0x100L), ("42", 0x2000L, 0x100L) },
                Hspc.Select(Pach => (Pach.Name, Pach.Offset, Pach.Length)).ToArray());
            AssertParts(Hspc[1].PachParts, ("200", 0x50, 9), ("201", 0x59, 6));

            // A bare container becomes one unnamed container at offset 0 whose length is the exact
            // file size, not rounded.
            var Single = (PachInformation[])PacHandler.OpenPacFile(Write(First));
            Assert.Equal(("", 0L, (long)First.Length), (Single[0].Name, Single[0].Offset, Single[0].Length));
            AssertParts(Single[0].PachParts, ("100", 32, 10), ("101", 42, 6));
            AssertParts(((PachInformation[])PacHandler.OpenPacFile(Write(Second)))[0].PachParts, ("200", 0x50, 9), ("201", 0x59, 6));
        }

        [Fact]
        public void AFileOfAnotherTypeGivesNull()
        {
            string FilePath = Write(Encoding.ASCII.GetBytes("ZIP!and more bytes"));
            // An unrecognised "ZIP!" tag gives null rather than an exception.
            Assert.Null(PacHandler.OpenPacFile(FilePath));
            AssertClosed(FilePath);
        }

        [Fact]
        public void ATableRunningPastTheFileEndThrows()
        {
            // The header claims 1000 parts, but only 24 table bytes follow.
            byte[] Truncated = Concat(Encoding.ASCII.GetBytes("PACH"), Words(1000), new byte[24]);
            string FilePath = Write(Truncated);
            Assert.Throws<EndOfStreamException>(() => PacHandler.OpenPacFile(FilePath));
            AssertClosed(FilePath);
            byte[] Hspc = Packages.Hspc(new ulong[] { 1 }, First);
            // Overwriting the container count at 0x38 with 0x10000 makes the name table run past
            // the file end.
            Words(0x10000).CopyTo(Hspc, 0x38);
            Assert.Throws<EndOfStreamException>(() => PacHandler.OpenPacFile(Write(Hspc)));
        }

        [Fact]
        public void ExtractsAContainerByIndexOrName()
        {
            string FilePath = Epk8();
            // A whole container comes back padded to 0x100 blocks, the unit its length is stored
            // in.
            Assert.Equal(Padded(Second), PacHandler.ReturnPachFile(FilePath, 1));
            Assert.Equal(Padded(First), PacHandler.ReturnPachFile(FilePath, "CONT0000"));
            Assert.Null(PacHandler.ReturnPachFile(FilePath, 2));
            AssertClosed(FilePath);
            Assert.Null(PacHandler.ReturnPachFile(FilePath, "NOTTHERE"));
            AssertClosed(FilePath);
        }

        [Fact]
        public void ExtractsAPartOfTheFirstContainer()
        {
            string FilePath = Epk8();
            // Without a container selector, the part is taken from the first container.
            Assert.Equal(Part2, PacHandler.ReturnDataPart(FilePath, 1));
            Assert.Equal(Part1, PacHandler.ReturnDataPart(FilePath, "100"));
            Assert.Null(PacHandler.ReturnDataPart(FilePath, 2));
            AssertClosed(FilePath);
            Assert.Null(PacHandler.ReturnDataPart(FilePath, "999"));
            AssertClosed(FilePath);
        }

        [Fact]
        public void ExtractsAPartOfAGivenContainer()
        {
            string FilePath = Epk8();
            Assert.Equal(Part4, PacHandler.ReturnDataPart(FilePath, 1, 1));
            Assert.Equal(Part2, PacHandler.ReturnDataPart(FilePath, "101", 0));
            Assert.Equal(Part3, PacHandler.ReturnDataPart(FilePath, 0, "CONT0001"));
            Assert.Equal(Part4, PacHandler.ReturnDataPart(FilePath, "201", "CONT0001"));
        }

        [Fact]
        public void AMissingContainerOrPartGivesNull()
        {
            string FilePath = Epk8();
            // Part 2 of container 1 is missing; container 2 does not exist.
            Assert.Null(PacHandler.ReturnDataPart(FilePath, 2, 1));
            Assert.Null(PacHandler.ReturnDataPart(FilePath, 0, 2));
            AssertClosed(FilePath);
            // Part names are looked up per container, so "100" is not found in container 1.
            Assert.Null(PacHandler.ReturnDataPart(FilePath, "100", 1));
            AssertClosed(FilePath);
            Assert.Null(PacHandler.ReturnDataPart(FilePath, 0, "NOTTHERE"));
            Assert.Null(PacHandler.ReturnDataPart(FilePath, "999", "CONT0000"));
            AssertClosed(FilePath);

            // A package with no container, and a container of a type with no part table
            string Empty = Write(Directory("EPK8", new string[0]));
            // A package with no containers gives null for any request.
            Assert.Null(PacHandler.ReturnPachFile(Empty, "CONT0000"));
            Assert.Null(PacHandler.ReturnDataPart(Empty, "100"));
            string Raw = Write(Directory("EPK8", new[] { "RAW00000" }, Encoding.ASCII.GetBytes("raw data")));
            // A container without a recognised tag has no part table, so no part can be taken from
            // it.
            Assert.Null(PacHandler.ReturnDataPart(Raw, 0));
            Assert.Null(PacHandler.ReturnDataPart(Raw, "100"));
            AssertClosed(Raw);
        }
    }
}
