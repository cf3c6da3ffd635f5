/*
 * Defines the public string constant CALNONO for use by other code.
 */
namespace TalviRen {
    public static class SingleInstanceAppIds {
        public const string CALNONO = "PWI3SingleInstanceMutex";
    }
}
