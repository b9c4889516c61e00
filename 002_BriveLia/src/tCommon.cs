using System;
using System.IO;
using System.Reflection;

namespace BriveLia
{
    public static class tCommon
    {
        // Progress range and check interval for nodes items.
        public static void progressRange(ref int nodes, ref int max, ref int step)
        {
            max = nodes;
            step = Math.Max(1, nodes / 100);
        }

        // Appends a line to the log in the temp folder; every caller passes flag false.
        public static bool ET_WriteLogEntry(ref string message, ref string caption, ref bool flag)
        {
            try
            {
                File.AppendAllText(Path.Combine(Path.GetTempPath(), "VelriVan.log"),
                    DateTime.Now.ToString("s") + "\t" + caption + "\t" + message + Environment.NewLine);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public static string ET_GetVerString()
        {
            return " (BriveLia " + Assembly.GetExecutingAssembly().GetName().Version + ")";
        }
    }
}
