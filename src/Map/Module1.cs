/*
 * Wraps a DataProvider in flat static helpers that copy its fields into out parameters. Systems
 * are walked with a GetFirstSystem call followed by GetNextSystem calls, and cell attributes are
 * read through GetCellValue. Success is reported as a 1/0 int rather than a bool. Sink attachment
 * turns failed HRESULTs into exceptions, except E_NOINTERFACE. TryGetDouble converts a boxed
 * variant of a few numeric types to a double.
 */
using System;
using System.Runtime.InteropServices;
using TEMS.Business.Positioning;

namespace Map
{
    internal partial class Module1
    {
        /// <summary>
        /// The COM HRESULT for E_NOINTERFACE. The unchecked cast keeps the high bit set, so the
        /// constant is negative and can be compared with the hr &lt; 0 results below.
        /// </summary>
        private const int E_NOINTERFACE = unchecked((int)0x80004002);
        /// <summary>
        /// Bit in HeadingFlags that GetHeading tests to decide whether Heading holds a usable
        /// value.
        /// </summary>
        private const int HeadingInvalidFlag = 4;

        /// <summary>
        /// Does nothing when impl.Positioning is null, so the update is silently dropped. Latitude
        /// is passed to Create before longitude, the reverse of this method's parameter order.
        /// </summary>
        internal static void UpdatePosition(Impl impl, double longitude, double latitude)
        {
            if (impl.Positioning != null)
            {
                impl.Positioning.Create(new Latitude(latitude), new Longitude(longitude));
            }
        }

        /// <summary>
        /// Returns a new Impl typed as DataProvider. UpdatePosition needs the Impl type itself.
        /// </summary>
        internal static DataProvider CreateDataProvider()
        {
            return new Impl();
        }

        internal static void GetMsgUpperLimit(DataProvider provider, out int msgUpperLimit)
        {
            msgUpperLimit = provider.MsgUpperLimit;
        }

        internal static void GetPosition(DataProvider provider, out double latitude, out double longitude, out int positionFlags)
        {
            latitude = provider.Latitude;
            longitude = provider.Longitude;
            positionFlags = provider.PositionFlags;
        }

        internal static void GetHeading(DataProvider provider, out double heading, out int headingFlags)
        {
            // no valid heading available
            if ((provider.HeadingFlags & HeadingInvalidFlag) != 0)
            {
                // double.MaxValue is the sentinel for an invalid heading. For example, flags 5
                // give 5 & 4 = 4, so the heading becomes MaxValue. The raw flags are still
                // returned below, so callers can check the bit themselves.
                heading = double.MaxValue;
            }
            else
            {
                heading = provider.Heading;
            }
            headingFlags = provider.HeadingFlags;
        }

        internal static void GetMsgServerName(DataProvider provider, out string msgServerName)
        {
            msgServerName = provider.MsgServerName;
        }

        internal static void GetMobileSystem(DataProvider provider, out int mobileSystem)
        {
            mobileSystem = provider.MobileSystem;
        }

        internal static void GetFirstSystem(DataProvider provider, out ushort system, out int valid)
        {
            // valid is 1 when GetFirst reports a system; system is whatever GetFirst wrote.
            // GetNextSystem continues the same walk over provider.Systems.
            valid = provider.Systems.GetFirst(out system) ? 1 : 0;
        }

        internal static void GetNextSystem(DataProvider provider, out ushort system, out int valid)
        {
            valid = provider.Systems.GetNext(out system) ? 1 : 0;
        }

        internal static void GetSystemCount(DataProvider provider, ushort system, out int count)
        {
            count = provider.Systems.GetCount(system);
        }

        internal static void GetCellDirection(DataProvider provider, object cell, out double direction, out int valid)
        {
            // The four cell getters differ only in the CellNameToolIE key and the out type. Each
            // one maps GetCellValue's bool result to 1 or 0.
            valid = GetCellValue(provider, cell, CellNameToolIE.Direction, out direction) ? 1 : 0;
        }

        internal static void GetCellBeamWidth(DataProvider provider, object cell, out double beamWidth, out int valid)
        {
            valid = GetCellValue(provider, cell, CellNameToolIE.BeamWidth, out beamWidth) ? 1 : 0;
        }

        internal static void GetCellSystem(DataProvider provider, object cell, out int system, out int valid)
        {
            valid = GetCellValue(provider, cell, CellNameToolIE.System, out system) ? 1 : 0;
        }

        internal static void GetCellType(DataProvider provider, object cell, out string cellType, out int valid)
        {
            valid = GetCellValue(provider, cell, CellNameToolIE.CellType, out cellType) ? 1 : 0;
        }

        internal static void ClearItems(DataProvider provider)
        {
            provider.Items.Clear();
        }

        internal static void GetItemCount(DataProvider provider, out int count)
        {
            count = provider.Items.Count;
        }

        internal static void AttachSink1(DataProvider provider, object unknown)
        {
            // Success codes (hr >= 0) pass through. Failures throw through
            // Marshal.ThrowExceptionForHR. E_NOINTERFACE is ignored, so an object lacking the
            // sink's interface leaves this call returning normally. AttachSink2 to AttachSink5
            // repeat this on their own sinks.
            int hr = provider.Sink1.Attach(unknown);
            if (hr < 0 && hr != E_NOINTERFACE)
            {
                Marshal.ThrowExceptionForHR(hr);
            }
        }

        internal static void AttachSink2(DataProvider provider, object unknown)
        {
            int hr = provider.Sink2.Attach(unknown);
            if (hr < 0 && hr != E_NOINTERFACE)
            {
                Marshal.ThrowExceptionForHR(hr);
            }
        }

        internal static void AttachSink3(DataProvider provider, object unknown)
        {
            int hr = provider.Sink3.Attach(unknown);
            if (hr < 0 && hr != E_NOINTERFACE)
            {
                Marshal.ThrowExceptionForHR(hr);
            }
        }

        internal static void AttachSink4(DataProvider provider, object unknown)
        {
            int hr = provider.Sink4.Attach(unknown);
            if (hr < 0 && hr != E_NOINTERFACE)
            {
                Marshal.ThrowExceptionForHR(hr);
            }
        }

        internal static void AttachSink5(DataProvider provider, object unknown)
        {
            int hr = provider.Sink5.Attach(unknown);
            if (hr < 0 && hr != E_NOINTERFACE)
            {
                Marshal.ThrowExceptionForHR(hr);
            }
        }

        internal static void SetType(DataProvider provider, int type)
        {
            provider.Type = type;
        }

        internal static void ResetMsgUpperLimit(DataProvider provider)
        {
            // After this, GetMsgUpperLimit reports -1 until the limit is set again.
            provider.MsgUpperLimit = -1;
        }

        /// <summary>
        /// Only an exactly boxed short, int, float, double or byte is accepted. A boxed long,
        /// decimal or string gives false with value 0, and so does null. For example, a boxed
        /// (short)7 yields 7.0 and true.
        /// </summary>
        internal static bool TryGetDouble(DataProvider provider, object variant, out double value)
        {
            bool result = true;
            if (variant is short)
            {
                value = (short)variant;
            }
            else if (variant is int)
            {
                value = (int)variant;
            }
            else if (variant is float)
            {
                // Widening a float keeps its binary value, so 0.1f becomes about 0.10000000149
                // rather than 0.1.
                value = (float)variant;
            }
            else if (variant is double)
            {
                value = (double)variant;
            }
            else if (variant is byte)
            {
                value = (byte)variant;
            }
            else
            {
                value = 0d;
                result = false;
            }
            return result;
        }
    }
}
