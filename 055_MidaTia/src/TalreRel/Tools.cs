namespace TalreRel
{
    /// <summary>
    /// Length conversions between pixels, inches and millimetres, plus reading integers from raw
    /// bytes.
    /// </summary>
    class Tools
    {
        /// <summary>
        /// Converts length in pixels to lenght in inches.
        /// </summary>
        /// <param name="lengthInPixels">Length in pixels</param>
        /// <param name="DPI">DPI resolution</param>
        /// <returns>Length in inches</returns>
        public static double PixelsToInches(int lengthInPixels, int DPI = 100)
        {
            // The division is done in floating point, so fractions of an inch are kept, e.g. 150
            // px at 100 DPI is 1.5 in.
            return (double)lengthInPixels / DPI;
        }

        /// <summary>
        /// The cast truncates toward zero, e.g. 8.55 in at 300 DPI is 2565.0 giving 2565, and 0.999
        /// in gives 299.
        /// </summary>
        public static int InchesToPixels(double value, int DPI)
        {
            return (int)(DPI * value);
        }

        /// <summary>
        /// Converts length in inches to lenght in mm.
        /// </summary>
        /// <param name="lengthInInches">Length in inches</param>
        /// <returns>Length in mm</returns>
        public static double InchesToMilimeters(double lengthInInches)
        {
            return lengthInInches * 25.4;
        }

        /// <summary>
        /// Converts length in pixels to lenght in milimeters.
        /// </summary>
        /// <param name="lengthInPixels">Length in pixels</param>
        /// <param name="DPI">DPI resolution</param>
        /// <returns>Length in milimeters</returns>
        public static double PixelsToMilimeters(int lengthInPixels, int DPI = 100)
        {
            // For example, 300 px at 300 DPI is 1 in, which is 25.4 mm.
            return InchesToMilimeters(PixelsToInches(lengthInPixels, DPI));
        }

        /// <summary>
        /// Recalculates length value in pixel for specific DPI resolution.
        /// </summary>
        /// <param name="value">Sorce length in pixels</param>
        /// <param name="destinationDPI">Destination DPI resolution</param>
        /// <param name="sourceDPI">Source DPI resolution (default 100)</param>
        /// <returns>Recalculated length in pixels</returns>
        public static int RescaleLengthInPixels(int value, int destinationDPI, int sourceDPI = 100)
        {
            // Multiplying before dividing keeps integer precision, e.g. 150 px from 100 to 300 DPI
            // gives 45000 / 100 = 450. The remainder is dropped. Very large products overflow int
            // without an error in an unchecked context.
            return value * destinationDPI / sourceDPI;
        }

        /// <summary>
        /// Reads the arrayIndex-th 4-byte little-endian integer, so arrayIndex counts words, not
        /// bytes. Bytes 01 02 00 00 at word 0 give 513.
        /// </summary>
        public static int ByteArrayToInt(byte[] byteArray, int arrayIndex)
        {
            int value = 0;
            value += byteArray[(arrayIndex * 4) + 0];
            value += (byteArray[(arrayIndex * 4) + 1] << 8);
            value += (byteArray[(arrayIndex * 4) + 2] << 16);
            // A top byte of 0x80 or more makes the result negative.
            value += (byteArray[(arrayIndex * 4) + 3] << 24);
            return value;
        }
    }
}
