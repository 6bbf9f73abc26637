/*
 * Trace listener whose WriteLine puts the current local date and time, then two spaces, in front
 * of each message.
 */
using System;

namespace Nortavio.LogWriters
{
    public class DatedTextTraceListener : System.Diagnostics.TextWriterTraceListener
    {
        public override void WriteLine(string message)
        {
            try
            {
                // Escaped slash and colon stay literal, so the separators don't change with the
                // current culture.
                string sLine = string.Format("{0:MM\\/dd\\/yyyy HH\\:mm\\:ss}", Microsoft.VisualBasic.DateAndTime.Now) + "  " + message;
                base.WriteLine(sLine);
            }
            catch (Exception)
            {
            }
        }
    }
}
