namespace MaxIm
{
    /// <summary>
    /// Image dark subtraction scaling behavior
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("4FC38256-453B-4D8A-9E3B-A564FC1A6222")]
    public enum DarkFrameScalingType
    {
        /// <summary>
        /// Values are fixed integers matched across COM; renumbering or reordering members breaks
        /// the contract with the external component.
        /// </summary>
        dfsNone = 0,
        dfsAutoScale = 1,
        dfsAutoOptimize = 2,
        dfsManual = 3,
    }

    /// <summary>
    /// Image deconvolution operations
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("54DEED82-312F-4DA2-8AEA-3C0937D25BBF")]
    public enum DeconvOperation
    {
        /// <summary>
        /// Apply next iteration
        /// </summary>
        mxIterate = 0,
        mxMaximumEntropy = 1,
        mxLucyRichardson = 2,
        /// <summary>
        /// Ends the run; its value 99 stands apart from the step values 0 to 2.
        /// </summary>
        mxEndDeconvolution = 99,
    }
}
