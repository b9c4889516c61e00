/*
 * Fixed string tables read by key: messages maps codes to progress and error texts, and
 * edgeOptions maps short codes to the option strings passed to wEdges, so that
 * edgeOptions.GetString("LS") gives "SMOOTHEDGES".
 */
using System.Collections.Generic;

namespace BriveLia
{
    public static class ML_MA
    {
        public class tTable
        {
            private readonly Dictionary<string, string> _values;

            /// <summary>
            /// The dictionary is stored by reference, so every lookup reads the same instance.
            /// </summary>
            public tTable(Dictionary<string, string> values) { _values = values; }

            public string GetString(string key)
            {
                // An unknown key leaves s null, so GetString returns null instead of throwing.
                string s;
                _values.TryGetValue(key, out s);
                return s;
            }
        }

        public static readonly tTable messages = new tTable(new Dictionary<string, string>
        {
            { "MA0034", "Writing edges" },
            { "MA0038", "Writing nodes" },
            { "MA0039", "TIN output" },
            { "MA0040", "Writing concave hull" },
            { "MA0099", "Error: " },
            { "MA0179", "Removing long boundary edges" },
            { "MA0180", "Ordering hull points" },
            { "MA0248", "Cancelled by the user" },
        });

        // Values of wEdges' sOption.
        public static readonly tTable edgeOptions = new tTable(new Dictionary<string, string>
        {
            { "LS", "SMOOTHEDGES" },
            { "LE", "ELEVATIONIZEDEDGES" },
            { "LET", "ELEVATIONIZEDTRIANGLES" },
        });
    }
}
