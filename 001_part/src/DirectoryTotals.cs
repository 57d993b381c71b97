/// <summary>
/// The file count and total byte size that DirectoryMeasurer.Measure adds up for a folder.
/// </summary>
public struct DirectoryTotals
{
	public int FileCount;
	public long TotalBytes;
}
