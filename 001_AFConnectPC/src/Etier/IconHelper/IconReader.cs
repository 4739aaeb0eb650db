namespace Etier.IconHelper
{
	using System.Drawing;
	using System.Runtime.InteropServices;

	public class IconReader
	{
		public enum IconSize
		{
			Large,
			Small
		}
		public enum FolderType
		{
			Open,
			Closed
		}

		public static Icon GetFileIcon(string name, IconSize size, bool linkOverlay)
		{
			Shell32.SHFILEINFO psfi = new Shell32.SHFILEINFO();
			// 272 is SHGFI_ICON plus SHGFI_USEFILEATTRIBUTES, so the file need not exist; 32768
			// adds the link overlay and 1 picks the small icon.
			uint uFlags = 272;
			if (linkOverlay)
			{
				uFlags += 32768;
			}

			if (IconReader.IconSize.Small == size)
			{
				uFlags += 1;
			}

			// 128 is FILE_ATTRIBUTE_NORMAL, used because the file attributes are taken from this
			// argument rather than the disk.
			Shell32.SHGetFileInfo(name, 128, ref psfi, (uint)Marshal.SizeOf(psfi), uFlags);

			// Now get the icon:
			Icon icon = (Icon)Icon.FromHandle(psfi.hIcon).Clone(); // Get a copy that doesn't use the original handle
			User32.DestroyIcon(psfi.hIcon); // Clean up native icon to prevent resource leak

			return icon;
		}

		public static Icon GetFolderIcon(IconSize size, FolderType folderType)
		{
			// Same base flags; adding 2 asks for the open-folder icon.
			uint flags = 272;
			if (folderType == FolderType.Open)
			{
				flags += 2;
			}
			if (IconReader.IconSize.Small == size)
			{
				flags += 1;
			}

			Shell32.SHFILEINFO shfi = new Shell32.SHFILEINFO();

			// 16 is FILE_ATTRIBUTE_DIRECTORY, so a null path yields the generic folder icon.
			Shell32.SHGetFileInfo(null, 16, ref shfi, (uint)Marshal.SizeOf(shfi), flags);

			Icon icon = (Icon)Icon.FromHandle(shfi.hIcon).Clone(); // Get a copy that doesn't use the original handle
			User32.DestroyIcon(shfi.hIcon); // Clean up native icon to prevent resource leak

			return icon;
		}
	}
}
