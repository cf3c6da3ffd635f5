using System.IO;

namespace TalviRen {
    public static class PathUtil {
        public static string CombinePaths(params string[] parts) {
            return Path.Combine(parts);
        }
    }
}
