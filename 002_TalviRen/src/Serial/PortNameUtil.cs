namespace TalviRen.Serial {
    public static class PortNameUtil {
        /// <summary>
        /// Some platforms hand back port names with stray characters after the name. Each name is
        /// cut, in place, at its first character that is not printable ASCII.
        /// </summary>
        public static void StripGarbageFromEndOfPortNames(string[] portNames) {
            for (int i = 0; i < portNames.Length; i++) {
                string name = portNames[i];
                int end = 0;
                while (end < name.Length && name[end] > ' ' && name[end] < 0x7F)
                    end++;
                portNames[i] = name.Substring(0, end);
            }
        }
    }
}
