/*
 * Drives a two-camera scanner through a HemeraSS device object created in the constructor.
 * ConnectDevice comes first: it initialises the device, resets the IP board and sets per-camera
 * line, height and flip parameters, then configures both cameras and the transporter. Callers then
 * enable OMR on image slot 0 and/or JPEG download on image slot 1 for each camera, and send page
 * layouts with SendPageToCamera. Scanning runs between StartScan and StopScan, with results pulled
 * through ReceiveDataFromScanner. Camera enum values double as the device's camera indices.
 */
using System;
using Zalbevio.Remark;
using TalreRel;

namespace MidaTia
{
    /// <summary>
    /// Exception types for device faults and for the end of a batch; they only pass messages and
    /// inner exceptions on to Exception.
    /// </summary>
    public class DeviceException : Exception
    {
        public DeviceException()
        {

        }

        public DeviceException(string message)
            : base(message) { }

        public DeviceException(string message, Exception inner)
            : base(message, inner) { }
    }

    public class EndOfBatchException : Exception
    {
        public EndOfBatchException()
        {

        }

        public EndOfBatchException(string message)
            : base(message) { }

        public EndOfBatchException(string message, Exception inner)
            : base(message, inner) { }
    }

    public class ZalbevioWrapper
    {
        public ZalbevioWrapper()
        {

            device = new HemeraSS();
            // One flag per camera, indexed by the Camera values 0 and 1.
            enableImageDownloadOnCamera = new bool[2];
            enableOmrOnCamera = new bool[2];

            for (int i = 0; i < 2; i++)
            {
                enableOmrOnCamera[i] = false;
                enableImageDownloadOnCamera[i] = false;
            }
        }

        public void ConnectDevice()
        {
            // 4400 goes to both cameras as the maximum height. The transporter receives it converted
            // from pixels to millimetres and divided by 10. The cameras themselves are configured
            // with 1400.
            int documentLengthInPixels = 44 * 100;
            // Initialisation and the IP board reset come before any SetIpParameter call, so the
            // parameters below go to a freshly reset board.
            device.InitializeDevice();
            device.ResetIpBoard();

            device.SetIpParameter(0, HemeraSS.IE5G_CONFIG_IP_INTEGER_CAMERA_CHANNEL, 0);
            device.SetIpParameter(1, HemeraSS.IE5G_CONFIG_IP_INTEGER_CAMERA_CHANNEL, 0);

            // Start and stop lines scale with DPI, multiplying before the integer division: at 200
            // DPI camera 0 gets 100 and 300, and camera 1 gets 320 and 520.
            device.SetIpParameter(0, HemeraSS.DS_CONFIG_IP_INTEGER_START_LINES, 50 * device.GetDPI() / 100);
            device.SetIpParameter(0, HemeraSS.DS_CONFIG_IP_INTEGER_STOP_LINES, 150 * device.GetDPI() / 100);
            device.SetIpParameter(1, HemeraSS.DS_CONFIG_IP_INTEGER_START_LINES, 160 * device.GetDPI() / 100);
            device.SetIpParameter(1, HemeraSS.DS_CONFIG_IP_INTEGER_STOP_LINES, 260 * device.GetDPI() / 100);

            device.SetIpParameter(0, HemeraSS.DS_CONFIG_IP_INTEGER_MAX_HEIGHT, documentLengthInPixels);
            device.SetIpParameter(1, HemeraSS.DS_CONFIG_IP_INTEGER_MAX_HEIGHT, documentLengthInPixels);

            device.SetIpParameter(0, HemeraSS.DS_CONFIG_IP_INTEGER_LINE_LENGTH, 16 * 225);
            device.SetIpParameter(1, HemeraSS.DS_CONFIG_IP_INTEGER_LINE_LENGTH, 16 * 225);

            // Horizontal flip is set on camera 0 only.
            device.SetIpParameter(0, HemeraSS.DS_CONFIG_IP_INTEGER_HORIZONTAL_FLIP, 1);
            device.SetIpParameter(1, HemeraSS.DS_CONFIG_IP_INTEGER_HORIZONTAL_FLIP, 0);

            int maxSpeed = 0;
            int transporterSpeed = 1400;

            // Both calls share maxSpeed by reference, so the second call starts from whatever the
            // first left in it.
            device.ConfigureCamera(0, transporterSpeed, false, ref maxSpeed);
            device.ConfigureCamera(1, transporterSpeed, true, ref maxSpeed);
            // The int cast truncates the millimetre value divided by 10 toward zero.
            device.ConfigureTransporter(transporterSpeed, (int)(Tools.PixelsToMilimeters(documentLengthInPixels, device.GetDPI()) / 10d));
        }

        public void DisconnectDevice()
        {
            device.CloseDevice();
        }

        /// <summary>
        /// Front and Back are aliases with the same values as A and B, so either name casts to the
        /// device's camera index 0 or 1.
        /// </summary>
        public enum Camera
        {
            A = 0,
            B = 1,
            Front = A,
            Back = B
        }

        /// <summary>
        /// Points image slot 0 of the camera at OMR result output and switches the camera channel
        /// from the 0 set in ConnectDevice to 2.
        /// </summary>
        public void EnableOmrProcessingOnCamera(Camera camera)
        {
            device.SetIpParameter((int)camera, HemeraSS.IE5G_CONFIG_IP_INTEGER_TRANSPORTER_ENABLE, 1);
            device.SetIpParameter((int)camera, HemeraSS.IE5G_CONFIG_IP_INTEGER_CAMERA_CHANNEL, 2);
            device.SetIpParameter((int)camera, HemeraSS.IE5G_CONFIG_IP_INTEGER_OMR_HORIZONTAL_RESOLUTION, 3000);
            device.SetIpParameter((int)camera, HemeraSS.IE5G_CONFIG_IP_INTEGER_OMR_VERTICAL_RESOLUTION, 3000);
            device.SetImageParameter((int)camera, 0, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_PROCESS_ENABLE, 1);
            device.SetImageParameter((int)camera, 0, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_IMAGE_TYPE, HemeraSS.DS_IMAGE_TYPE_OMR_RESULT);
        }

        /// <summary>
        /// Works on image slot 1, leaving slot 0 and its OMR settings untouched; resolution follows
        /// the device DPI in both directions.
        /// </summary>
        public void EnableImageDownloadOnCamera(Camera camera)
        {
            device.SetIpParameter((int)camera, HemeraSS.IE5G_CONFIG_IP_INTEGER_TRANSPORTER_ENABLE, 1);
            device.SetIpParameter((int)camera, HemeraSS.IE5G_CONFIG_IP_INTEGER_CAMERA_CHANNEL, 2);
            device.SetImageParameter((int)camera, 1, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_VERTICAL_RESOLUTION, device.GetDPI());
            device.SetImageParameter((int)camera, 1, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_HORIZONTAL_RESOLUTION, device.GetDPI());
            device.SetImageParameter((int)camera, 1, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_PROCESS_ENABLE, normalImageProcess);
            device.SetImageParameter((int)camera, 1, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_IMAGE_TYPE, HemeraSS.DS_IMAGE_TYPE_JPEG);
        }

        public void StartScan()
        {
            device.IpStart();
        }

        /// <summary>
        /// Blocks in WaitForImageReadyEx for the given timeout, default 500, then returns the
        /// ResultData the device builds.
        /// </summary>
        public ResultData ReceiveDataFromScanner(int timeOut = 500)
        {
            device.WaitForImageReadyEx(timeOut);
            return device.GetResultData();
        }

        public void StopScan()
        {
            device.DownloadLog();
            device.IpStop();
        }

        public void SendPageToCamera(Camera camera, Page page)
        {
            if (page == null)
            {
                throw new ArgumentNullException("Page was null.");
            }

            // Rounded to the nearest integer by adding 0.5 before truncating: ColumnWidth 0.2
            // gives 5 and passes, while 0.3 gives 3.33, which becomes 3 and is rejected. Widths
            // from about 0.154 to 0.286 pass the 4 to 6 check.
            double resolution = 1.0 / page.ColumnWidth;

            int outputResolution = (int)(resolution + 0.5);
            if (outputResolution < 4 || outputResolution > 6)
            {
                throw new ArgumentException("Page.ColumnWidth has wrong value");
            }

            device.SetImageParameter((int)camera, 0, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_RASTER_DENOMINATOR, outputResolution);

            // An optional FirstSampleManualShift attribute sets the OMR sample shift, rescaled
            // with the device DPI; without it the shift is set to 0 further down.
            int index = page.Attributes.IndexOfKey("FirstSampleManualShift");
            if (index != -1)
            {
                int xShiftInPixels = Tools.RescaleLengthInPixels(Convert.ToInt32(page.Attributes.Values[index]), device.GetDPI(), 100);
                device.SetImageParameter((int)camera, 0, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_SAMPLE_SHIFT, xShiftInPixels);
            }

            device.SetImageParameter((int)camera, 0, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_HEIGHT_PERCENT, 100);
            device.SetImageParameter((int)camera, 0, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_WIDTH_PERCENT, 100);

            int cell_shift = 0;
            if (index == -1)
                device.SetImageParameter((int)camera, 0, HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_SAMPLE_SHIFT, cell_shift);

            // Barcode slots are numbered from 0 in the order of page.Fields.Values, and only
            // barcode fields take a slot.
            int barcodeIndex = 0;
            foreach (var field in page.Fields.Values)
            {
                if (field.RecognitionType == Zalbevio.Remark.Template.RecognitionType.Barcode)
                {
                    Barcode bc = new Barcode((BarcodeField)field, device.GetDPI());
                    bc.SendToIP(ref device, (int)camera, 0, barcodeIndex);
                    ++barcodeIndex;
                }
            }
        }

        public void PaperTrackSort(int documentNumber, int destinationPocket)
        {
            device.PaperTrackSort(documentNumber, destinationPocket);
        }

        private HemeraSS device;
        private bool[] enableOmrOnCamera;
        private bool[] enableImageDownloadOnCamera;
        /// <summary>
        /// Value written as the process-enable flag for the JPEG image slot.
        /// </summary>
        private const int normalImageProcess = 1;
        private const int omrImageProcess = 0;
    }
}
