// Stand-in for the ASCOM platform's driver profile store (the ASCOM platform is not to be had
// here): keeps each driver's values in a text file of name=value lines under the user's folder,
// ~/.ascom/Profile/<DeviceType>/<driver id>.txt, so that they survive the process.
using System;
using System.Collections.Generic;
using System.IO;

namespace ASCOM.Utilities
{
    public class Profile : IDisposable
    {
        /// <summary>Kind of device whose drivers are read and written, e.g. "Focuser".</summary>
        public string DeviceType { get; set; } = "Telescope";

        /// <summary>The value stored under name (in subKey, when given), or defaultValue when there is none.</summary>
        public string GetValue(string driverId, string name, string subKey, string defaultValue)
        {
            string value;
            return Read(driverId).TryGetValue(Key(name, subKey), out value) ? value : defaultValue;
        }

        public void WriteValue(string driverId, string name, string value)
        {
            var values = Read(driverId);
            values[Key(name, "")] = value;
            var lines = new List<string>();
            foreach (var pair in values)
                lines.Add(pair.Key + "=" + pair.Value);
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath(driverId)));
            File.WriteAllLines(FilePath(driverId), lines);
        }

        public void Dispose() { }

        static string Key(string name, string subKey)
        {
            return string.IsNullOrEmpty(subKey) ? name : subKey + "\\" + name;
        }

        string FilePath(string driverId)
        {
            string home = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
            return Path.Combine(home, ".ascom", "Profile", DeviceType, driverId + ".txt");
        }

        Dictionary<string, string> Read(string driverId)
        {
            var values = new Dictionary<string, string>();
            if (File.Exists(FilePath(driverId)))
                foreach (string line in File.ReadAllLines(FilePath(driverId)))
                {
                    int i = line.IndexOf('=');
                    if (i > 0)
                        values[line.Substring(0, i)] = line.Substring(i + 1);
                }
            return values;
        }
    }
}
