/*
 * Carries a sheet's printer settings part as raw bytes and gives the fixed DEVMODEW layout for
 * reading fields out of them. With sequential layout and natural alignment the struct marshals to
 * 220 bytes: 64 for each 32-character name, 2 per short and 4 per uint.
 */
using System;
using System.Runtime.InteropServices;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Bytes of a sheet's printer settings part (a DEVMODE block).
    /// </summary>
    internal class XlsxPrinterSettingsBin
    {
        /// <summary>
        /// In a DEVMODE block, driver private data dmDriverExtra bytes long follows the dmSize
        /// bytes of the public part.
        /// </summary>
        internal byte[] data;
        internal uint size;
    }

    /// <summary>
    /// Win32 DEVMODEW, in its real layout (dmFields at byte 0x48, dmOrientation at 76,
    /// dmPaperLength/Width at 80/82).
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    internal struct DEVMODE
    {
        private const int CCHDEVICENAME = 32;
        private const int CCHFORMNAME = 32;

        /// <summary>
        /// Marshalled as 32 UTF-16 characters, 64 bytes, so dmSpecVersion lands at offset 64.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = CCHDEVICENAME)]
        public string dmDeviceName;
        public ushort dmSpecVersion;
        public ushort dmDriverVersion;
        public ushort dmSize;
        public ushort dmDriverExtra;
        /// <summary>
        /// A bit mask telling which of the following fields hold set values.
        /// </summary>
        public uint dmFields;
        public short dmOrientation;
        public short dmPaperSize;
        public short dmPaperLength;
        public short dmPaperWidth;
        public short dmScale;
        public short dmCopies;
        public short dmDefaultSource;
        public short dmPrintQuality;
        public short dmColor;
        public short dmDuplex;
        public short dmYResolution;
        public short dmTTOption;
        public short dmCollate;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = CCHFORMNAME)]
        public string dmFormName;
        public ushort dmLogPixels;
        public uint dmBitsPerPel;
        public uint dmPelsWidth;
        public uint dmPelsHeight;
        public uint dmDisplayFlags;
        public uint dmDisplayFrequency;
        public uint dmICMMethod;
        public uint dmICMIntent;
        public uint dmMediaType;
        public uint dmDitherType;
        public uint dmReserved1;
        public uint dmReserved2;
        public uint dmPanningWidth;
        public uint dmPanningHeight;
    }
}
