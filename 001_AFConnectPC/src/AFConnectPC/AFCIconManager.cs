using System;
using System.Collections.Generic;

using System.Windows.Media.Imaging;
using WpfControlLibrary1;

using System.IO;
using System.Drawing;

namespace AFConnectPC
{
	/// <summary>
	/// Pairs a cached icon bitmap with the file item pointing at its saved PNG, keyed by a hash
	/// of the bitmap's pixels.
	/// </summary>
	class FileIconPair
	{
		public Bitmap m_bitmap;
		public int m_iconHash;

		public AFCFileItem m_item;
	};

	class AFCIconManager
	{
		static List<FileIconPair> g_pairs;
		static AFCFileItem g_genericFolder;
		static AFCFileItem g_genericFile;

		static Bitmap GetBitmap(BitmapSource source)
		{
			var self = new Bitmap(source.PixelWidth,
								  source.PixelHeight,
								  System.Drawing.Imaging.PixelFormat.Format32bppPArgb);

			// Both bitmaps use premultiplied 32-bit ARGB, so the stride-sized buffer from LockBits
			// can take the source pixels directly.
			var data = self.LockBits(new Rectangle(Point.Empty, self.Size),
									 System.Drawing.Imaging.ImageLockMode.WriteOnly,
									 System.Drawing.Imaging.PixelFormat.Format32bppPArgb);
			// Int32Rect.Empty copies the whole source; the buffer size is height times stride of
			// the locked bitmap.
			source.CopyPixels(System.Windows.Int32Rect.Empty,
				data.Scan0,
				data.Height * data.Stride,
				data.Stride);
			self.UnlockBits(data);

			return self;
		}

		public static Bitmap IconFromFilePath(string filePath)
		{
			var bitmapSource = c_icon_of_path.icon_of_path_large(filePath, true, true);
			return GetBitmap(bitmapSource);
		}

		public static AFCFileItem IconItemForFileItem(AFCFileItem item)
		{
			if (g_pairs == null) {
				g_pairs = new List<FileIconPair>();
			}

			try {
				var bitmap = IconFromFilePath(item.FullPath);
				if (bitmap != null)
				{
					Bitmap newBitmap;
					// Icons larger than 100 in either side are scaled to exactly 100x100, so a
					// non-square icon loses its aspect ratio.
					if (bitmap.Width > 100 || bitmap.Height > 100)
					{
						newBitmap = new Bitmap(bitmap, 100, 100);
					}
					else
					{
						newBitmap = bitmap;
					}
					// The original is disposed only when a scaled copy replaced it; otherwise
					// it is the bitmap kept and saved.
					if (newBitmap != bitmap)
					{
						bitmap.Dispose();
					}

					newBitmap.MakeTransparent();

					// The PNG file name and the cache lookup both use this hash, so one hash
					// always maps to one file in the shared folder, and equal icons share it.
					var bitmapHash = 17;
					for (int x = 0; x < newBitmap.Width; x++)
						for (int y = 0; y < newBitmap.Height; y++)
							bitmapHash = bitmapHash * 31 + newBitmap.GetPixel(x, y).ToArgb();
					foreach(FileIconPair existingPair in g_pairs) {
						if (existingPair.m_iconHash == bitmapHash) {
							return existingPair.m_item; // found the existing item
						}
					}

					// We don't have it, create one
					string filename;
					string appDataFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
					filename = string.Format("{0}\\Selmelin\\AwesomeFilesConnect", appDataFolder);
					// CreateDirectory does nothing if the folder already exists, so it is safe
					// on every call.
					Directory.CreateDirectory( filename );
					filename = string.Format("{0}\\{1}.png", filename, bitmapHash);
					newBitmap.Save(filename, System.Drawing.Imaging.ImageFormat.Png);

					var pair = new FileIconPair();
					pair.m_item = new AFCFileItem(filename);
					pair.m_bitmap = newBitmap;
					pair.m_iconHash = bitmapHash;
					g_pairs.Add(pair);

					return pair.m_item;
				}
			} catch(Exception e) {
				Console.Out.WriteLine("Got an exception while trying to get a new file icon: {0}", e);
				return GenericIcon(item);
			}


			return GenericIcon(item);
		}

		/// <summary>
		/// Returns one shared item per kind, created on first use; a null item gets the file image.
		/// </summary>
		public static AFCFileItem GenericIcon(AFCFileItem item)
		{
			// a generic icon for folders and generic files
			if (item != null) {
				if (item.IsDirectory)
				{
					if (g_genericFolder == null)
					{
						g_genericFolder = new AFCFileItem(Path.Combine("Images", "Folder.png"));
					}

					return g_genericFolder;
				}
				else
				{
					if (g_genericFile == null)
					{
						g_genericFile = new AFCFileItem(Path.Combine("Images", "File.png"));
					}

					return g_genericFile;
				}
			}
			else {
				if (g_genericFile == null)
				{
					g_genericFile = new AFCFileItem(Path.Combine("Images", "File.png"));
				}
				return g_genericFile;
			}
		}
	}
}
