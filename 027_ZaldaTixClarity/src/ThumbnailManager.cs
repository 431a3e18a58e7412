/*
 * Produces thumbnail bitmaps for image files, using a cache keyed by file path and last write
 * time. On a miss it reads the intensity data through a file reader, scales it down to the
 * requested size, converts it to a WPF BitmapSource and writes the encoded image into the cache.
 * On a hit it decodes the cached bytes instead. Disposing the manager disposes the cache.
 */
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Api.IO;
using System;
using System.IO;
using System.Windows.Media.Imaging;
using System.Windows.Media;

namespace ZaldaTix.Clarity
{
	public class ThumbnailManager : IThumbnailManager, IDisposable
	{
		private readonly IFileReaderFactory _fileReaderFactory;
		private readonly IClarityImageFactory _imageFactory;
		private readonly ICache _cache;

		public ThumbnailManager(IFileReaderFactory fileReaderFactory, IClarityImageFactory imageFactory, ICache cache)
		{
			_fileReaderFactory = fileReaderFactory;
			_imageFactory = imageFactory;
			_cache = cache;	
		}

		public BitmapSource? GetThumbnail(string file, int width, int height)
		{
			BitmapSource? image = null;
			var lastModified = File.GetLastWriteTimeUtc(file);
			byte[] thumbnailBytes = _cache.GetItem(file, lastModified);
			// An empty byte array is treated as a cache miss.
			if (thumbnailBytes.Length == 0)
			{
				using IClarityImage? clarityImage = CreateImage(file, width, height);
				if (clarityImage != null)
				{
					// The bitmap is built from the image before the image is written to the cache,
					// and both are disposed when this block ends.
					image = CreateBitmapSource(clarityImage);
					using Stream destination = _cache.CreateItem(file, lastModified);
					clarityImage.Write(destination, ImageFormat.Full);
				}
			}
			else
			{
				using Stream stream = new MemoryStream(thumbnailBytes);
				var bitmapImage = new BitmapImage();
				bitmapImage.BeginInit();
				// OnLoad reads the whole stream during EndInit, so the bitmap stays usable after
				// the MemoryStream is disposed at the end of the block.
				bitmapImage.CacheOption = BitmapCacheOption.OnLoad;
				bitmapImage.StreamSource = stream;
				bitmapImage.EndInit();
				image = bitmapImage;
			}
			return image;
		}

		public IClarityImage? CreateImage(string file, int width, int height)
		{
			IClarityImage? image = null;
			// Returns null when no reader is produced for the file; otherwise it builds the image
			// from the intensity data and shrinks it to the requested size.
			var reader = _fileReaderFactory.CreateReader(file);
			if (reader != null)
			{
				var info = reader.ReadInfo();
				var imageData = reader.GetIntensity();
				image = _imageFactory.Create(imageData, info.IntensityHeaders);
				if (image != null)
				{
					image.Thumbnail(width, height);
				}
			}
			return image;
		}

		private static BitmapSource CreateBitmapSource(IClarityImage image)
		{
			PixelFormat pixelFormat;
			// Only a bit depth of 8 maps to Gray8, and any other depth is treated as 16-bit gray.
			if (image.BitDepth == 8)
			{
				pixelFormat = PixelFormats.Gray8;
			}
			else
			{
				pixelFormat = PixelFormats.Gray16;
			}
			byte[] values = image.GetValues();
			int bytesPerChannel = pixelFormat.BitsPerPixel / 8;
			// The stride is the width times the bytes per pixel, so a Gray16 image 200 pixels wide
			// has rows of 400 bytes.
			return BitmapSource.Create(image.Width, image.Height, image.DpiX, image.DpiY, pixelFormat, null, values, image.Width * bytesPerChannel);
		}

		#region IDisposable Support
		private bool disposedValue;

		protected virtual void Dispose(bool disposing)
		{
			if (!disposedValue)
			{
				if (disposing)
				{
					_cache?.Dispose();
				}

				disposedValue = true;
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion
	}
}
