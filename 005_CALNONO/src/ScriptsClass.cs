namespace CALNONO
{
    /// <summary>
    /// Runs the scripts that the code requests through Request.Scripts: EFA homing and autofocus.
    /// </summary>
    partial class ScriptsClass
    {
        internal void Service()
        {
            ServiceHoming();
            ServiceAutoFocus();
        }

        partial void ServiceHoming();
        partial void ServiceAutoFocus();
    }
}
