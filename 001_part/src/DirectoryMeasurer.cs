/*
 * Counts files and sums their sizes in bytes for one directory, adding the totals of every nested
 * subdirectory when asked. A directory that does not exist yields zero totals.
 */
using System.IO;

public sealed class DirectoryMeasurer
{
	private DirectoryMeasurer()
	{
	}

	public static DirectoryTotals Measure(DirectoryInfo directory, bool includeSubFolder)
	{
		DirectoryTotals result = default(DirectoryTotals);
		result.FileCount = 0;
		result.TotalBytes = 0L;
		if (directory.Exists)
		{
			result.FileCount += directory.GetFiles().Length;
			FileInfo[] files = directory.GetFiles();
			foreach (FileInfo fileInfo in files)
			{
				result.TotalBytes += fileInfo.Length;
			}
			if (includeSubFolder)
			{
				DirectoryInfo[] directories = directory.GetDirectories();
				foreach (DirectoryInfo subDirectory in directories)
				{
					// Passing true here means that once the top call includes subfolders, every
					// deeper level is included too.
					DirectoryTotals dirSummary = DirectoryMeasurer.Measure(subDirectory, true);
					result.FileCount += dirSummary.FileCount;
					result.TotalBytes += dirSummary.TotalBytes;
				}
			}
		}
		return result;
	}
}
