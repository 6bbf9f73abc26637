/*
 * Writes timestamped lines to the text file named by LogFile, opening and closing the file on each
 * WriteMessage call. A lock object held per instance keeps threads that share one writer from
 * writing the file at the same time. AppendFile set to false makes the next successful write
 * overwrite the file, after which appending resumes. Failures go to Trace and return false.
 */
using System;
using System.Diagnostics;
using Microsoft.VisualBasic;
using System.IO;

namespace Nortavio.LogWriters
{
    public class FileLogWriter
    {
        private bool m_Append;
        private string m_LogFile;
        private object m_FileLock;

        /// <summary>
        /// LogFile stays empty, so WriteMessage returns false until LogFile is set.
        /// </summary>
        public FileLogWriter()
        {
            m_Append = true;
            m_LogFile = "";
            m_FileLock = new object();
            try
            {
                m_Append = true;
                m_LogFile = "";
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.ToString());
            }
        }

        /// <summary>
        /// FileName is stored as given; a null or empty name makes WriteMessage return false.
        /// </summary>
        public FileLogWriter(string FileName)
        {
            m_Append = true;
            m_LogFile = "";
            m_FileLock = new object();
            try
            {
                m_Append = true;
                m_LogFile = FileName;
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.ToString());
            }
        }

        public bool AppendFile
        {
            get { return m_Append; }
            set { m_Append = value; }
        }

        public string LogFile
        {
            get { return m_LogFile; }
            set
            {
                m_LogFile = value;
            }
        }

        public bool WriteMessage(string msgStr)
        {
            bool WriteMessageRet = default(bool);
            StreamWriter sWriter = null;
            string sLine;
            try
            {
                // Null or empty path returns false without touching any file or writing to Trace.
                if (m_LogFile == null)
                {
                    WriteMessageRet = false;
                    return WriteMessageRet;
                }
                if (m_LogFile.Length == 0)
                {
                    WriteMessageRet = false;
                    return WriteMessageRet;
                }
                sLine = string.Format("{0:MM\\/dd\\/yyyy HH\\:mm\\:ss}", DateAndTime.Now) + "  " + msgStr;
                // Only opening, writing and closing are locked; the timestamp is taken before, so
                // lines from racing threads can land slightly out of time order.
                lock (m_FileLock)
                {
                    sWriter = new StreamWriter(m_LogFile, m_Append);
                    sWriter.WriteLine(sLine);
                    sWriter.Flush();
                    sWriter.Close();
                    sWriter = null;
                }
                // Overwrite mode lasts one write: later calls append to what this call wrote.
                m_Append = true;
                WriteMessageRet = true;
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.ToString());
                WriteMessageRet = false;
            }
            finally
            {
                // sWriter is non-null here only if an exception came after the file opened, such
                // as a failed WriteLine or Flush.
                lock (m_FileLock)
                {
                    if (sWriter != null)
                    {
                        sWriter.Close();
                        sWriter = null;
                    }
                }
            }
            return WriteMessageRet;
        }
    }
}
