// Stand-in for WMI, the Windows management service, which Mono does not implement.
// It holds only what GiSystemInfo.WinOSinfo calls. "SELECT * FROM <class>" is answered with the
// instances of that class found in the data file named by the environment variable WMI_DATA_FILE:
// one [<class>] section per instance, key=value properties; a missing property is null.
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;

namespace System.Management
{
    public class SelectQuery
    {
        public SelectQuery(string queryString) { QueryString = queryString; }

        public string QueryString { get; }
    }

    public class ManagementObject
    {
        internal readonly Dictionary<string, object> Properties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public object this[string propertyName]
        {
            get { return Properties.TryGetValue(propertyName, out object value) ? value : null; }
        }
    }

    public class ManagementObjectSearcher
    {
        private readonly SelectQuery query;

        public ManagementObjectSearcher(SelectQuery query) { this.query = query; }

        public List<ManagementObject> Get()
        {
            Match select = Regex.Match(query.QueryString, @"^\s*SELECT\s+\*\s+FROM\s+(\w+)\s*$", RegexOptions.IgnoreCase);
            if (!select.Success) {
                throw new NotSupportedException("Query not supported: " + query.QueryString);
            }
            List<ManagementObject> instances = new List<ManagementObject>();
            ManagementObject current = null;
            foreach (string rawLine in File.ReadAllLines(Environment.GetEnvironmentVariable("WMI_DATA_FILE"))) {
                string line = rawLine.Trim();
                int equals = line.IndexOf('=');
                if (line.StartsWith("[") && line.EndsWith("]")) {
                    bool wanted = string.Equals(line.Substring(1, line.Length - 2).Trim(), select.Groups[1].Value, StringComparison.OrdinalIgnoreCase);
                    current = wanted ? new ManagementObject() : null;
                    if (current != null) {
                        instances.Add(current);
                    }
                }
                else if (current != null && equals > 0) {
                    current.Properties[line.Substring(0, equals).Trim()] = line.Substring(equals + 1).Trim();
                }
            }
            return instances;
        }
    }
}
