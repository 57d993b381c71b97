using System.IO;

public sealed class DirectoryMeasurer
{
	/// <summary>
	/// Private constructor keeps this a static-only helper with no instances.
	/// </summary>
	private DirectoryMeasurer()
	{
	}

	public static DirectoryTotals Measure(DirectoryInfo directoryinfo, bool includeSubFolder)
	{
		DirectoryTotals result = default(DirectoryTotals);
		result.FileCount = 0;
		result.TotalBytes = 0L;
		// A missing folder yields zero files and zero bytes rather than an error.
		if (directoryinfo.Exists)
		{
			result.FileCount += directoryinfo.GetFiles().Length;
			FileInfo[] files = directoryinfo.GetFiles();
			foreach (FileInfo fileInfo in files)
			{
				result.TotalBytes += fileInfo.Length;
			}
			if (includeSubFolder)
			{
				DirectoryInfo[] directories = directoryinfo.GetDirectories();
				foreach (DirectoryInfo directoryinfo2 in directories)
				{
					// Passing true keeps recursion going, so every nested level is counted.
					DirectoryTotals dirSummary = DirectoryMeasurer.Measure(directoryinfo2, true);
					result.FileCount += dirSummary.FileCount;
					result.TotalBytes += dirSummary.TotalBytes;
				}
			}
		}
		return result;
	}
}
