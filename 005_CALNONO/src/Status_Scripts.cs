/*
 * Holds state for the automated scripts: motor homing, mount homing, autofocus, Hartmann
 * measurement, automatic mount modelling and plate solving. Autofocus also gates new requests with
 * a countdown when its scheduler is on, and keeps a log buffer per client. Log adds text only for
 * the client set by SetActiveFocusClientId, GetLogMessages drains one client's buffer, and emptied
 * buffers of other clients are dropped; all three take the same lock.
 */
using TalviRen;
using System;
using System.Collections.Generic;
using System.Linq;

namespace CALNONO
{
    internal static partial class Status
    {
        internal static class Scripts
        {
            /// <summary>
            /// Two homing states; Service_UpdateStatusStringAndColor reads entry 0 for the focuser
            /// and entry 1 for the rotator.
            /// </summary>
            internal static int[] HomingState = new int[2];

            internal static class HomingMount
            {
                /// <summary>
                /// True while either mount axis is in the Active homing state; any other state on
                /// both gives false.
                /// </summary>
                internal static bool Active
                {
                    get
                    {
                        if (Theta.State == (int)enumHomeMountState.Active || Phi.State == (int)enumHomeMountState.Active)
                        {
                            return true;
                        }

                        return false;
                    }
                }
                internal static int ScriptIndex = 0;
                internal static HomingMountChannel Theta = new HomingMountChannel((int)enumAddress.MountTheta);
                internal static HomingMountChannel Phi = new HomingMountChannel((int)enumAddress.MountPhi);
            }

            internal static class AutoFocus
            {
                internal static int State = (int)enumAutoFocusState.NotActive;
                internal static string LatestResultString = "";
                internal static double LatestResult_PositionMicron = 0;
                internal static DateTime LatestResult_DateTime;
                internal static double LatestResult_DiameterPx = 5;
                internal static double LatestResult_TolerMicrons = 400;
                internal static bool LatestResult_Success = false;

                /// <summary>
                /// Starts already expired, so the first request after start-up is permitted even
                /// with the scheduler on.
                /// </summary>
                internal static Countdown CountdownUntilRequestAllowed = Countdown.AlreadyExpired;

                internal static double NextCountdownIntervalMinutes = 60;

                internal static bool SchedulerEnabled = false;

                internal static bool IsStartingOrRunning
                {
                    get
                    {
                        // Counts a pending start request as running, so a second start is not
                        // issued before State leaves NotActive.
                        return Request.Scripts.AutoFocusStart_Flag || State != (int)enumAutoFocusState.NotActive;
                    }
                }

                /// <summary>
                /// With the scheduler off, autofocus is always permitted; with it on, only once the
                /// countdown has expired.
                /// </summary>
                internal static bool AutoFocusPermitted
                {
                    get
                    {
                        if (!SchedulerEnabled)
                        {
                            return true;
                        }
                        else
                        {
                            return CountdownUntilRequestAllowed.Expired;
                        }
                    }
                }

                /// <summary>
                /// Converts minutes to seconds; with the default of 60 minutes the countdown runs
                /// 3600 seconds.
                /// </summary>
                internal static void StartNextCountdown()
                {
                    CountdownUntilRequestAllowed = Countdown.Seconds(60 * NextCountdownIntervalMinutes);
                }

                /// <summary>
                /// One message queue per client ID; only the active client's queue receives new
                /// text.
                /// </summary>
                private static Dictionary<string, Queue<string>> LogMessages = new Dictionary<string, Queue<string>>();
                private static object _locker = new object();

                /// <summary>
                /// An empty ID means no client is active, so Log discards text.
                /// </summary>
                private static string ActiveFocusClientId = "";

                private const int MAX_LOG_QUEUE_SIZE = 100;

                /// <summary>
                /// Appends to the active client's queue, creating it if needed, then trims from the
                /// front so at most 100 messages remain; the 101st message pushes out the oldest.
                /// </summary>
                internal static void Log(string text)
                {
                    lock (_locker)
                    {
                        // Don't log anything if we don't have an active client ID.
                        if (ActiveFocusClientId == "")
                        {
                            return;
                        }

                        if (!LogMessages.ContainsKey(ActiveFocusClientId))
                        {
                            LogMessages[ActiveFocusClientId] = new Queue<string>();
                        }

                        LogMessages[ActiveFocusClientId].Enqueue(text);

                        while (LogMessages[ActiveFocusClientId].Count > MAX_LOG_QUEUE_SIZE)
                        {
                            LogMessages[ActiveFocusClientId].Dequeue();
                        }
                    }
                }

                /// <summary>
                /// Returns the client's queued messages and empties the queue; an unknown client
                /// gets an empty array. Clearing first lets ClearOldClients remove the now-empty
                /// queue when this client is no longer active.
                /// </summary>
                internal static string[] GetLogMessages(string clientId)
                {
                    lock (_locker)
                    {
                        if (LogMessages.ContainsKey(clientId))
                        {
                            var result = LogMessages[clientId].ToArray();
                            LogMessages[clientId].Clear();
                            ClearOldClients();
                            return result;
                        }
                        return new string[0];
                    }
                }

                /// <summary>
                /// Changing the active client drops any empty queues of other clients; queues still
                /// holding messages stay until read.
                /// </summary>
                internal static void SetActiveFocusClientId(string clientId)
                {
                    lock (_locker)
                    {
                        ActiveFocusClientId = clientId;
                        ClearOldClients();
                    }
                }

                /// <summary>
                /// The nested lock is the same object already held by the callers, and a C# lock
                /// can be re-entered by the thread holding it.
                /// </summary>
                private static void ClearOldClients()
                {
                    lock (_locker)
                    {
                        // Keys are copied to an array first because a dictionary cannot be changed
                        // while being enumerated.
                        foreach (var candidateId in LogMessages.Keys.ToArray())
                        {
                            if ((candidateId != ActiveFocusClientId)
                                && (LogMessages[candidateId].Count == 0))
                            {
                                LogMessages.Remove(candidateId);
                            }
                        }
                    }
                }

            }

            internal static class Hartmann
            {
                internal static int State = (int)enumHartmannState.NotActive;
                internal static int ImageCountCompleteCurrentPosition = 0;
                internal static int ImageCountRequestedCurrentPosition = 0;
                internal static string LatestResultString = "";
            }

            internal static class AutoMountModel
            {
                internal static int State = (int)enumAutoMountModelState.NotActive;
                internal static int CalPointsComplete = 0;
                internal static bool Calpoint_GotoRequested;
                internal static bool Calpoint_GotoComplete;
                internal static bool Calpoint_ImageAndPlatesolveRequested;
                internal static bool Calpoint_PlatesolveFinished_CalpointAdded;
            }

            internal static class PlateSolve
            {
                internal static DateTime dateTimeLastFinished;
            }
        }
    }
}
