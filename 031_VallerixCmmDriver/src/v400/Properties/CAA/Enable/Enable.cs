/*
 * Turns slots 0 through 22, 24 and 25 of a 26-slot integer array held by the device into bool
 * properties, with one flag per slot. Every getter and setter locks on cmc and fetches the whole
 * array through CAAGetConfigEnable. A getter then tests its one slot for the value 1. A setter
 * changes that one slot and sends the whole array back through CAASetConfigEnable. Nothing is
 * cached, so each access is a full device round trip. Two reads taken one after another can
 * disagree if another caller changes the device between them.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CAA.Enable
{
    /// <summary>
    /// Keeps no copy of the flags. The device array is the only store, so every read shows the
    /// device as it is at that moment.
    /// </summary>
    class Enable :Property
    {
        /// <summary>
        /// Hands cmc to the Property base. Every member below locks on the cmc member and reaches
        /// the device through it.
        /// </summary>
        public Enable(Vallerix.Cmm.Driver.Devices.Cmc cmc) :base(cmc){ }

        /// <summary>
        /// Backed by slot 0. The getter and setter here set the pattern that every later property
        /// repeats with its own slot index.
        /// </summary>
        public bool GeometricErrorCompensation
        {
            get
            {
                int[] instruction;
                bool errorCompensation;

                // Other code that locks the same object cannot run during the fetch here. In the
                // setter it also cannot run between the fetch and the send, so two setters on
                // different flags cannot each write back a stale copy that undoes the other's
                // change.
                lock (cmc)
                {
                    // A new 26-element buffer is made on each call, covering indices 0 to 25. It
                    // is passed by ref, so the device call can fill it in place or hand back a
                    // different array.
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    // Only the exact value 1 counts as enabled. A 0, and any other number such as
                    // 2 or -1, reads as false.
                    errorCompensation = (instruction[0] == 1) ? true : false;
                }
                // The bool was copied out inside the lock, so it is returned after the lock is
                // released without touching the device again.
                return errorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    // The current array is fetched first so that the send below carries every
                    // other slot unchanged. For example, if the device reports 1 in slots 0, 1 and
                    // 2 and this setter gets false, the array sent back has 0 in slot 0 and still
                    // has 1 in slots 1 and 2. Sending a freshly allocated array would write 0 to
                    // every other flag instead.
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    // true is written as 1 and false as 0, the same encoding the getter tests for.
                    instruction[0] = (value) ? 1 : 0;
                    // The whole array goes back to the device, not just the changed slot. If the
                    // fetch above throws, this line is never reached and the device keeps its old
                    // values.
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 1. The getter treats only 1 as true, and the setter fetches, changes one
        /// slot and sends, like the property above.
        /// </summary>
        public bool XDX
        {
            get
            {
                int[] instruction;
                bool xdxErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    // If the fetched array holds 1 at index 1, this returns true. A 0 there, or
                    // any value other than 1, returns false.
                    xdxErrorCompensation = (instruction[1] == 1) ? true : false;
                }
                return xdxErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    // Only index 1 of the fetched copy changes. The other 25 values go back
                    // exactly as the device reported them.
                    instruction[1] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 2, using the same lock, fetch, test or change, and send sequence as the
        /// properties above.
        /// </summary>
        public bool XDY
        {
            get
            {
                int[] instruction;
                bool xdyErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    xdyErrorCompensation = (instruction[2] == 1) ? true : false;
                }
                return xdyErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[2] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 3. Setting it does not alter slots 0 to 2 or any later slot.
        /// </summary>
        public bool XDZ
        {
            get
            {
                int[] instruction;
                bool xdzErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    xdzErrorCompensation = (instruction[3] == 1) ? true : false;
                }
                return xdzErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[3] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 4. Each get and each set makes its own fetch, so a value read here can be
        /// out of date by the time it is used.
        /// </summary>
        public bool XRX
        {
            get
            {
                int[] instruction;
                bool xrxErrorCompensation;
                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    xrxErrorCompensation = (instruction[4] == 1) ? true : false;
                }
                return xrxErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[4] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 5. Setting it to true writes 1 there, and a later get then returns true
        /// unless the device reports something else.
        /// </summary>
        public bool XRY
        {
            get
            {
                int[] instruction;
                bool xryErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    xryErrorCompensation = (instruction[5] == 1) ? true : false;
                }
                return xryErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[5] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 6, following the same lock, fetch and compare-to-1 pattern.
        /// </summary>
        public bool XRZ
        {
            get
            {
                int[] instruction;
                bool xrzErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    xrzErrorCompensation = (instruction[6] == 1) ? true : false;
                }
                return xrzErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    // Changes slot 6 of the fetched copy inside the lock, so no other setter
                    // locking cmc can send its own copy in between.
                    instruction[6] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 7. The indices run on from the previous property without a gap.
        /// </summary>
        public bool YDX
        {
            get
            {
                int[] instruction;
                bool ydxErrorCompensation;


                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    ydxErrorCompensation = (instruction[7] == 1) ? true : false;
                }
                return ydxErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[7] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 8. Its setter fetches the array first so that slot 7 and the others are
        /// preserved.
        /// </summary>
        public bool YDY
        {
            get
            {
                int[] instruction;
                bool ydyErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    ydyErrorCompensation = (instruction[8] == 1) ? true : false;
                }
                return ydyErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[8] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 9, with reads and writes done as a full array exchange under the lock on
        /// cmc.
        /// </summary>
        public bool YDZ
        {
            get
            {
                int[] instruction;
                bool ydzErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    ydzErrorCompensation = (instruction[9] == 1) ? true : false;
                }
                return ydzErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[9] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 10. A device value of 1 reads as true, and any other value reads as
        /// false.
        /// </summary>
        public bool YRX
        {
            get
            {
                int[] instruction;
                bool yrxErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    yrxErrorCompensation = (instruction[10] == 1) ? true : false;
                }
                return yrxErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[10] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 11, following the same fetch and compare pattern as the neighbouring
        /// properties.
        /// </summary>
        public bool YRY
        {
            get
            {
                int[] instruction;
                bool yryErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    yryErrorCompensation = (instruction[11] == 1) ? true : false;
                }
                return yryErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[11] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 12. Setting false writes 0 there and leaves every other slot as fetched.
        /// </summary>
        public bool YRZ
        {
            get
            {
                int[] instruction;
                bool yrzErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    yrzErrorCompensation = (instruction[12] == 1) ? true : false;
                }
                return yrzErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[12] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 13, the first of the run of slots 13 to 18 that the next five properties
        /// continue.
        /// </summary>
        public bool ZDX
        {
            get
            {
                int[] instruction;
                bool zdxErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    zdxErrorCompensation = (instruction[13] == 1) ? true : false;
                }
                return zdxErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[13] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 14, with the same lock, fetch and single-slot change as above.
        /// </summary>
        public bool ZDY
        {
            get
            {
                int[] instruction;
                bool zdyErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    zdyErrorCompensation = (instruction[14] == 1) ? true : false;
                }
                return zdyErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[14] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 15. The getter reports true only when slot 15 holds exactly 1.
        /// </summary>
        public bool ZDZ
        {
            get
            {
                int[] instruction;
                bool zdzErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    zdzErrorCompensation = (instruction[15] == 1) ? true : false;
                }
                return zdzErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[15] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 16. Each setter call costs two device calls, one fetch and one send.
        /// </summary>
        public bool ZRX
        {
            get
            {
                int[] instruction;
                bool zrxErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    zrxErrorCompensation = (instruction[16] == 1) ? true : false;
                }
                return zrxErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[16] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 17, following the same pattern as the properties before it.
        /// </summary>
        public bool ZRY
        {
            get
            {
                int[] instruction;
                bool zryErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    zryErrorCompensation = (instruction[17] == 1) ? true : false;
                }
                return zryErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[17] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }

        }
        /// <summary>
        /// Backed by slot 18, the last of the run that started at slot 13.
        /// </summary>
        public bool ZRZ
        {
            get
            {
                int[] instruction;
                bool zrzErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    zrzErrorCompensation = (instruction[18] == 1) ? true : false;
                }
                return zrzErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[18] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 19, read and written through the same full-array exchange.
        /// </summary>
        public bool HA_NDM
        {
            get
            {
                int[] instruction;
                bool hAndmErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    hAndmErrorCompensation = (instruction[19] == 1) ? true : false;
                }
                return hAndmErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[19] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 20. Only this property changes slot 20, and other setters carry it back
        /// unchanged.
        /// </summary>
        public bool HA_NRM
        {
            get
            {
                int[] instruction;
                bool hAnrmErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    hAnrmErrorCompensation = (instruction[20] == 1) ? true : false;
                }
                return hAnrmErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[20] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 21, using the same compare-to-1 getter and fetch, change, send setter.
        /// </summary>
        public bool Squareness
        {
            get
            {
                int[] instruction;
                bool squarenessErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    squarenessErrorCompensation = (instruction[21] == 1) ? true : false;
                }
                return squarenessErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[21] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 22, the last slot before the one that no property covers.
        /// </summary>
        public bool ToolOffset
        {
            get
            {
                int[] instruction;
                bool toolOffsetErrorCompensation;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    toolOffsetErrorCompensation = (instruction[22] == 1) ? true : false;
                }
                return toolOffsetErrorCompensation;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[22] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 24. No property reads or writes slot 23, so every setter in this class
        /// sends slot 23 back with whatever value the fetch returned.
        /// </summary>
        public bool ThermalAxes
        {
            get
            {
                int[] instruction;
                bool thermalAxes;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    thermalAxes = (instruction[24] == 1) ? true : false;
                }
                return thermalAxes;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[24] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
        /// <summary>
        /// Backed by slot 25, the last index of the 26-element array. Writing it keeps slots 0 to
        /// 24, including slot 23, as fetched.
        /// </summary>
        public bool ThermalPart
        {
            get
            {
                int[] instruction;
                bool thermalPart;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    thermalPart = (instruction[25] == 1) ? true : false;
                }
                return thermalPart;
            }
            set
            {
                int[] instruction;

                lock (cmc)
                {
                    instruction = new int[26];
                    cmc.Controller.Communication.Device.CAAGetConfigEnable(ref instruction);
                    instruction[25] = (value) ? 1 : 0;
                    cmc.Controller.Communication.Device.CAASetConfigEnable(instruction);
                }
            }
        }
    }
}
