namespace Etier.IconHelper
{
	using System;
	using System.Runtime.InteropServices;

	/// <summary>
	/// Needed so shell icon handles can be freed after they are cloned into managed Icons.
	/// </summary>
	public class User32 // Class containing imported PInvoke functions
	{
		[DllImport("User32.dll")]
		public static extern int DestroyIcon(IntPtr hIcon);
	}
}
