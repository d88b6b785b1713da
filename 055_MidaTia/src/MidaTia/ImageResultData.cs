/*
 * Tags a scanner result as an image and hands its payload back without decoding it.
 */
namespace MidaTia
{
    public class ImageResultData : ResultData
    {
        public ImageResultData(int documentId, ZalbevioWrapper.Camera camera, byte[] resultBuffer) : 
            base(ResultDataType.Image, documentId, camera, resultBuffer)
        {

        }

        /// <summary>
        /// Returns the stored array itself, so changes to it are seen by every holder.
        /// </summary>
        public byte[] GetImageData()
        {
            return binaryResult;
        }
    }
}
