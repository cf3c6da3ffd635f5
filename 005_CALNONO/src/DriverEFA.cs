namespace CALNONO
{
    // Placeholder until the EFA driver lands.
    class DriverEFA
    {
        internal bool ServiceRead() { return false; }
    }
}
