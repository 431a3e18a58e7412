namespace FileFormatsStorage.ARD
{
	/// <summary>
	/// Where one right-of-way JPEG lies inside the .ard archive.
	/// </summary>
	internal class JpegStreamInfo
	{
		internal string Label { get; }
		internal string Name { get; }
		internal long RealPosition { get; }
		internal long Size { get; }

		internal JpegStreamInfo(string label, string name, long realPosition, long size)
		{
			Label = label;
			Name = name;
			RealPosition = realPosition;
			Size = size;
		}
	}
}
