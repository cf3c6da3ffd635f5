/*
 * Holds one homing channel's ID, its last mask state, when its rate last changed, and its homing
 * state.
 */
using System;

namespace CALNONO
{
    class HomingMountChannel
    {
        /// <summary>
        /// Set only by the constructor.
        /// </summary>
        internal int ID;
        internal bool MaskStateLastTime = false;
        /// <summary>
        /// Starts 10 s before construction, so an elapsed-time check made before any rate change
        /// already sees a gap.
        /// </summary>
        internal DateTime RateDateTimeLastRateChange = DateTime.Now.AddSeconds(-10);
        /// <summary>
        /// Stored as an int cast from enumHomeMountState, beginning at NotActive.
        /// </summary>
        internal int State = (int)enumHomeMountState.NotActive;

        internal HomingMountChannel(int id)
        {
            ID = id;
        }
    }
}
