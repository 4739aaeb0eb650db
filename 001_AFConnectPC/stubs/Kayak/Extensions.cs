// Stand-in for the Kayak web server's Extensions: writes an exception and its inner exceptions.
namespace Kayak
{
    using System;
    using System.IO;

    public static class Extensions
    {
        public static void WriteException(this TextWriter writer, Exception exception)
        {
            for (string prefix = ""; exception != null; prefix = "Inner exception: ", exception = exception.InnerException)
            {
                writer.WriteLine("{0}[{1}] {2}", prefix, exception.GetType(), exception.Message);
                writer.WriteLine(exception.StackTrace);
            }
        }
    }
}
