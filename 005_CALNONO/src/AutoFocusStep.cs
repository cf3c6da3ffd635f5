using System.Collections.Concurrent;
using TalviRen.Extensions;
using TalviRen.Numerics;
using PW = TalviRen.Extensions;
using System.Windows.Forms;
using Common = AltaNix.Common;
using TalviRen.TelescopeAndFocuser.ASCOMTelescope;


namespace CALNONO
{
    /// <summary>
    /// Members carry no explicit values, so inserting or reordering steps changes the numeric value
    /// of every later step.
    /// </summary>
    enum AutoFocusStep
    {
        WaitForValidPosition,
        ConnectToCamera,
        CheckCameraConnection,
        MoveFocuserToNextStep,
        WaitForFocuser,
        WaitForMount,
        TakeImage,
        WaitForImageToDownload,
        WaitForImageToSave,
        CheckIfHaveAllImages,
        RunPlateSolve,
        WaitForPlateSolve,
        MoveToFinalPosition,
        CheckIfNeedToRepeat,
        AutoFocusFinished,
        AutoFocusFailed
    };  
}
