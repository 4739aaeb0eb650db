namespace WpfControlLibrary1
{
	using System.IO;
	using System.Windows;
	using System.Windows.Interop;
	using System.Windows.Media.Imaging;
	using Etier.IconHelper;

	/// <summary>
	/// The shell icon of a path as a WPF bitmap: the large folder icon for a directory, else the
	/// file's own large icon.
	/// </summary>
	public class c_icon_of_path
	{
		public static BitmapSource icon_of_path_large(string filePath, bool checkDisk, bool linkOverlay)
		{
			var icon = (checkDisk && Directory.Exists(filePath))
				? IconReader.GetFolderIcon(IconReader.IconSize.Large, IconReader.FolderType.Closed)
				: IconReader.GetFileIcon(filePath, IconReader.IconSize.Large, linkOverlay);
			using (icon)
			{
				return Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
			}
		}
	}
}
