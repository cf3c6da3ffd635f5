/*
 * Declares sixteen named steps whose integer values come implicitly from declaration order,
 * starting at 0 with WaitForValidPosition, so inserting or reordering members renumbers every
 * later one.
 */
using System.Collections.Concurrent;
using System.Windows.Forms;


namespace CALNONO
{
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
