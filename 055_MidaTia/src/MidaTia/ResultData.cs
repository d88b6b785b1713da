/*
 * Holds what every scanner result carries: its kind, the document number, the camera that produced
 * it and the raw buffer, all fixed at construction.
 */
namespace MidaTia
{
    public class ResultData
    {
        public ResultData(ResultDataType type, int documentId, ZalbevioWrapper.Camera camera, byte[] binaryResult)
        {
            this.binaryResult = binaryResult;
            dataType = type;
            documentNumber = documentId;
            this.camera = camera;
        }

        public ResultDataType GetDataType()
        {
            return dataType;
        }

        public int GetDocumentNumber()
        {
            return documentNumber;
        }

        public ZalbevioWrapper.Camera GetCamera()
        {
            return camera;
        }

        /// <summary>
        /// Protected so subclasses can decode it; the caller's array is kept by reference, not
        /// copied.
        /// </summary>
        protected byte[] binaryResult;
        private ResultDataType dataType;
        private int documentNumber;
        private ZalbevioWrapper.Camera camera;
    }
}
