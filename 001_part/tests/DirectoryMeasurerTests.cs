/*
 * Builds a three-level tree with files of 100, 30 and 7 bytes and measures it three ways. Top
 * level only gives 1 file and 100 bytes, recursive gives 3 files and 137 bytes, and a missing
 * folder gives zeros.
 */
using System.IO;
using Xunit;

public class DirectoryMeasurerTests
{
    [Fact]
    public void CountsFilesAndBytesWithAndWithoutSubfolders()
    {
        DirectoryInfo root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()));
        File.WriteAllBytes(Path.Combine(root.FullName, "a.bin"), new byte[100]);
        File.WriteAllBytes(Path.Combine(root.CreateSubdirectory("sub").FullName, "b.bin"), new byte[30]);
        // CreateSubdirectory creates the nested path even though sub already exists.
        File.WriteAllBytes(Path.Combine(root.CreateSubdirectory("sub/deep").FullName, "c.bin"), new byte[7]);
        try
        {
            DirectoryTotals top = DirectoryMeasurer.Measure(root, false);
            DirectoryTotals all = DirectoryMeasurer.Measure(root, true);
            DirectoryTotals none = DirectoryMeasurer.Measure(new DirectoryInfo(Path.Combine(root.FullName, "missing")), true);
            // FileCount is widened to long so all six values compare as one array.
            Assert.Equal(new[] { 1L, 100L, 3L, 137L, 0L, 0L }, new[] { top.FileCount, top.TotalBytes, all.FileCount, all.TotalBytes, none.FileCount, none.TotalBytes });
        }
        finally
        {
            root.Delete(true);
        }
    }
}
