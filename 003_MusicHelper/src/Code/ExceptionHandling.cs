using System;
using System.Text;

namespace MusicHelper.Code
{
    public static class ExceptionHandling
    {
        /// <summary>
        /// Type, message and stack trace of the exception and of each inner exception in turn.
        /// </summary>
        public static string GetFullExceptionInfo(Exception ex)
        {
            StringBuilder info = new StringBuilder();
            for (Exception e = ex; e != null; e = e.InnerException)
            {
                if (e != ex)
                {
                    info.AppendLine().AppendLine("Inner exception:");
                }
                info.AppendLine(e.GetType().FullName + ": " + e.Message);
                info.AppendLine(e.StackTrace);
            }
            return info.ToString();
        }
    }
}
