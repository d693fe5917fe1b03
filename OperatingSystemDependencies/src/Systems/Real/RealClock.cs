/*
 * Implements IClock by passing DateTime.Now and DateTime.Today straight through, both in the
 * machine's local time zone.
 */
using OperatingSystemDependencies.Interfaces;
using System;
namespace OperatingSystemDependencies.Systems.Real
{
    internal class RealClock : IClock
    {
        #region Members of the IClock interface
        public DateTime Now
        {
            get
            {
                return DateTime.Now;
            }
        }

        public DateTime Today
        {
            get
            {
                // Today is midnight at the start of the current local date.
                return DateTime.Today;
            }
        }
        #endregion
    }//End of class RealClock
}//End of namespace OperatingSystemDependencies.Systems.Real
