/*
 * Decodes an OMR result buffer as soon as the base constructor has stored it. The constructor
 * reads the mark-field column count, then one mark byte per column, then the barcode strings, and
 * keeps them in fields that the getters return. All three decoders read the shared binaryResult
 * through Tools.ByteArrayToInt, so a short or malformed buffer fails during construction.
 */
using TalreRel;

namespace MidaTia
{
    public class OmrResultData : ResultData
    {
        public OmrResultData(int documentId, ZalbevioWrapper.Camera camera, byte[] resultBuffer) : 
            base(ResultDataType.OmrResult, documentId, camera, resultBuffer)
        {
            DecodeMarkFieldColumns();
            DecodeArrayOfMarkedFields();
            DecodeArrayOfBarcodeMessages();
        }

        public byte[] GetMarkFields()
        {
            return markFields;
        }

        public string[] GetBarcodeMessages()
        {
            return barcodeMessages;
        }

        public int GetMarkFieldColumns()
        {
            return markFieldColumnsCount;
        }
        public byte[] GetOmrBinaryResult()
        {
            return binaryResult;
        }

        private void DecodeArrayOfMarkedFields()
        {
            int arePieceStartByteIndex = 32;
            int arePieceSizeBytes = 4;
            int hdr0PieceStartByteOffset = 2;
            int columnCountOffset = 9;
            // The column count used here comes from position 9, while GetMarkFieldColumns reports
            // the value read from position 8.
            int columnCount = Tools.ByteArrayToInt(binaryResult, columnCountOffset);
            markFields = new byte[columnCount];
            for (int i = 0; i < columnCount; i++)
            {
                // Fills from the end and keeps only the low byte of each entry: with 3 columns,
                // entry 0 lands in markFields[2] and entry 2 in markFields[0].
                markFields[columnCount - i - 1] = unchecked((byte)(
                    (Tools.ByteArrayToInt(binaryResult, i * arePieceSizeBytes + arePieceStartByteIndex + hdr0PieceStartByteOffset)) & 0xff));
            }
        }

        private void DecodeArrayOfBarcodeMessages()
        {
            int countOffset = 17;
            int arrayStartOffset = 20;
            int barcodeNumber = Tools.ByteArrayToInt(binaryResult, countOffset);
            int arrayStart = Tools.ByteArrayToInt(binaryResult, arrayStartOffset);
            barcodeMessages = new string[barcodeNumber];
            // Byte position of the barcode table; arrayStart counts 4-byte words, so a value of 10
            // starts at byte 40.
            int index = arrayStart * sizeof(uint);
            for (int i = 0; i < barcodeNumber; i++)
            {
                // Each record starts with one word that is skipped, then a length word, then the
                // text bytes.
                index += sizeof(uint);
                int barcodeLength = Tools.ByteArrayToInt(binaryResult, index / sizeof(uint));
                index += sizeof(uint);
                string barcodeMessage = "";
                for (int j = 0; j < barcodeLength; j++)
                {
                    // Each byte becomes one char of the same numeric value, so no text encoding is
                    // applied.
                    barcodeMessage += (char)binaryResult[index + j];
                }
                // Rounds up to the next 4-byte boundary: at index 100 with a 5-byte message,
                // (100+5+3)&~3 gives 108.
                index = ((index + barcodeLength + 3) & ~3);
                barcodeMessages[i] = barcodeMessage;
            }
        }

        private void DecodeMarkFieldColumns()
        {
            int offset = 8;
            markFieldColumnsCount = Tools.ByteArrayToInt(binaryResult, offset);
        }

        private int markFieldColumnsCount;
        private byte[] markFields;
        private string[] barcodeMessages;
    }
}
