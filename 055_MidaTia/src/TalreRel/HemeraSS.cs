/*
 * Drives an imaging device through a native library called via P/Invoke, always addressing one
 * fixed device id. InitializeDevice must succeed first: it sets the initialized flag, and most
 * other public methods check that flag before touching native code. Each wrapper calls one native
 * function and treats any nonzero status as failure. On failure it first writes the native log to
 * a file with DownloadLog, then throws DeviceException. GetResultData copies a native result
 * buffer into managed bytes, frees the native buffer and wraps the bytes as an image or OMR
 * result. ConfigureTransporter sends its ASCII commands through SendCommandToTransporter.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;
using System.Text;

namespace TalreRel
{
    /// <summary>
    /// Representation of DS Hemera SS imaging device.
    /// </summary>
    class HemeraSS
    {
        /// <summary>
        /// Set only by a successful InitializeDevice. Nothing in this class clears it, so one
        /// instance can be initialized once.
        /// </summary>
        private bool initialized;
        /// <summary>
        /// Resolved by the runtime on the first native call, not at construction. When the DLL
        /// cannot be loaded, that first call raises DllNotFoundException.
        /// </summary>
        private const string libraryName = "ds_hemera.dll";

        #region Constants

        #region Device related definitions
        /// <summary>
        /// Passed as the device argument to every native call, so each instance drives the same
        /// device.
        /// </summary>
        private const int deviceId = 1; // device id

        /// <summary>
        /// Returned by GetDPI and passed as the resolution to ds_configure_camera, so the two
        /// always agree.
        /// </summary>
        private const int DPI = 300;
        #endregion Device related definitions

        #region Error definitions
        /// <summary>
        /// Codes read from the transporter status that WaitForImageReadyEx receives. Only
        /// END_OF_BATCH is acted on; negative values there count as errors.
        /// </summary>
        public const int IE5G_TRANSPORTER_OK = 0;              // Transport ok.
        public const int IE5G_TRANSPORTER_RUNNING = 1;         // Transport running currently scanned document.
        public const int IE5G_TRANSPORTER_END_OF_BATCH = 2;    // No more documents to scan.
        /// <summary>
        /// Return codes of the native functions. Every wrapper compares against IE5G_OK, and only
        /// the wait methods single out IE5G_ERROR_TIMEOUT. Any other code is reported only as the
        /// number inside the DeviceException message.
        /// </summary>
        public const int IE5G_OK = 0;
        public const int IE5G_ERROR_OTHER = -1;
        public const int IE5G_ERROR_OPEN_DEVICE_FAILURE = -2;
        public const int IE5G_ERROR_UNSUPPORTED_FUNCTION = -3;
        public const int IE5G_ERROR_NO_IMAGE_DATA = -4;
        public const int IE5G_ERROR_CRC_FAILURE = -5;
        public const int IE5G_ERROR_UNSUPPORTED_DEVICE = -7;
        public const int IE5G_ERROR_PARAMETER_UNSUPPORTED = -8;
        public const int IE5G_ERROR_IMAGE_ID_OUT_OF_RANGE = -9;
        // image_id  in the configure functions is out of the range of the camera
        public const int IE5G_ERROR_HOST_MEM_ALLOC_FAILURE = -10;
        public const int IE5G_ERROR_HOST_BUFFER_OVERFLOW = -12;
        public const int IE5G_ERROR_WRONG_PATH = -14;
        public const int IE5G_ERROR_DEVICE_OPENED_ELSEWHERE = -20;
        public const int IE5G_ERROR_INCOMPATIBLE_FW_VERSION = -21;
        // Symphonie5G_SDK is incompatible with the firmware version of the boards
        public const int IE5G_ERROR_ACCESS_TO_CLOSE_DEVICE = -30;
        public const int IE5G_ERROR_CLOSE_DEVICE_FAILURE = -31;
        public const int IE5G_ERROR_DEVICE_SYNCH_FAILURE = -32;
        public const int IE5G_ERROR_CONTROL_CHANNEL_FAILURE = -33;
        public const int IE5G_ERROR_DATA_CHANNEL_FAILURE = -34;
        public const int IE5G_ERROR_DEVICE_SIDE_REFUSED = -35;
        public const int IE5G_ERROR_FLASH_WRITE_FAILURE = -36;
        public const int IE5G_ERROR_SPARTAN_FLASH_FAILURE = -37;
        public const int IE5G_ERROR_HOST_FILE_FAILURE = -38;
        public const int IE5G_ERROR_WRONG_PARAMETER = -39;
        public const int IE5G_ERROR_FEATURES_INCOMPATIBLE = -40;
        public const int IE5G_ERROR_FEATURES_WRONG_BOARD = -41;
        public const int IE5G_ERROR_MULTICOLOR_WRONG_PATH = -51;
        public const int IE5G_ERROR_MULTICOLOR_WRONG_VERSION = -52;
        public const int IE5G_ERROR_TRANSPORTER_NO_ANSWER = -59;
        public const int IE5G_ERROR_TRANSPORTER_TIMEOUT = -60;
        public const int IE5G_ERROR_TRANSPORTER_WRONG_PT_SIZE = -61;
        public const int IE5G_ERROR_BARCODE_ID_OUT_OF_RANGE = -70;
        public const int IE5G_ERROR_SYSTEM_NOT_READY = -71;
        public const int IE5G_ERROR_FREE_FIELD_ID_OUT_OF_RANGE = -72;
        public const int IE5G_ERROR_NO_DBFA8_ACK = -80;
        /// <summary>
        /// Mapped to TimeoutException instead of DeviceException, and no log is downloaded for it.
        /// </summary>
        public const int IE5G_ERROR_TIMEOUT = -101;
        public const int IE5G_ERROR_RESOLUTION = -150;
        public const int IE5G_ERROR_SCAN_SPEED = -151;
        #endregion Error definitions

        #region Device type
        /// <summary>
        /// Not referenced by the methods here.
        /// </summary>
        public const int IE5G_DEVICE_USB_1 = 1;
        #endregion Device type

        #region Camera ID definitions
        // use IE5G_CAMERA_A, IE5G_CAMERA_B,
        public const int IE5G_CAMERA_A = 0;
        /// <summary>
        /// Camera ids are passed through unchanged as the cameraId arguments of the configuration
        /// wrappers.
        /// </summary>
        public const int IE5G_CAMERA_B = 1;
        #endregion Camera ID definitions

        #region Interface type definitions
        public const int DS_INTERFACE_DISABLED = 0;
        public const int DS_INTERFACE_CLINK = 1;
        public const int DS_INTERFACE_GLINK = 2;
        #endregion Interface type definitions

        #region Feed input definitions
        public const int IE5G_FEED_INPUT_RGB_NON_INTERLEAVED = 0; // RGB 8 - 8 - 8 non interleaved
        public const int IE5G_FEED_INPUT_YUV_NON_INTERLEAVED = 1; // YUV 8 - 8 - 8 non interleaved
        public const int IE5G_FEED_INPUT_WIN_BITMAP = 2; // Widows BMP  - not supported
        #endregion Feed input definitions

        #region Camera type definitions
        public const int IE5G_CAMERA_TYPE_UNKNOWN = 0;
        public const int IE5G_CAMERA_TYPE_CIS_INT = 10; // 300 CIS
        public const int IE5G_CAMERA_TYPE_BT60M_AD = 60;
        public const int IE5G_CAMERA_TYPE_BT70M_AD = 70;
        public const int IE5G_CAMERA_TYPE_LC7K570MCL = 80; // front camera
        public const int IE5G_CAMERA_TYPE_LC70M = 90;      // back camera
        public const int IE5G_CAMERA_TYPE_FAFIK = 100;
        #endregion Camera type definitions

        #region Parameter settings of IP board
        /// <summary>
        /// Parameter keys for SetIpParameter and SetImageParameter; each value is passed unchanged
        /// as the native parameter argument. Note that the IE5G and DS image resolution keys share
        /// 0x8010 and 0x8011.
        /// </summary>
        public const int IE5G_CONFIG_IP_INTEGER_CAMERA_CHANNEL = 0x2001;
        public const int IE5G_CONFIG_IP_INTEGER_TRANSPORTER_ENABLE = 0x2007;
        public const int IE5G_CONFIG_IP_INTEGER_FEEDER_MODE = 0x2501;

        public const int IE5G_CONFIG_IMAGE_INTEGER_PROCESS_ENABLE = 0x8001;
        public const int IE5G_CONFIG_IMAGE_INTEGER_COMPONENTS_NO = 0x8002;
        public const int IE5G_CONFIG_IMAGE_INTEGER_IMAGE_TYPE = 0x8003;

        public const int IE5G_CONFIG_IP_INTEGER_OMR_HORIZONTAL_RESOLUTION = 0x4110;
        public const int IE5G_CONFIG_IP_INTEGER_OMR_VERTICAL_RESOLUTION = 0x4111;
        public const int IE5G_CONFIG_IMAGE_INTEGER_HORIZONTAL_RESOLUTION = 0x8010;
        public const int IE5G_CONFIG_IMAGE_INTEGER_VERTICAL_RESOLUTION = 0x8011;

        /// <summary>
        /// OMR sampling keys, also passed as plain parameter ids to SetImageParameter.
        /// </summary>
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_RASTER_DENOMINATOR = 0x8A00;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_WIDTH_PERCENT = 0x8A01;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_HEIGHT_PERCENT = 0x8A02;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_SAMPLE_SHIFT = 0x8A10;

        /// <summary>
        /// Barcode and free-field keys, meant for the parameter argument of SetBarcodeParameter and
        /// SetFreeFieldParameter.
        /// </summary>
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_TYPE = 0x8B00;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_ORIENTATION = 0x8B01;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_LEFT = 0x8B02;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_RIGHT = 0x8B03;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_TOP = 0x8B04;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_BOTTOM = 0x8B05;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_ENABLE = 0x8C00;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_LEFT = 0x8C01;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_RIGHT = 0x8C02;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_TOP = 0x8C03;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_BOTTOM = 0x8C04;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_REF_VAL_0 = 0x8C05;
        public const int IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_REF_VAL_1 = 0x8C06;

        // Image Generator background
        public const int DS_IMAGE_TYPE_JPEG = 1;
        /// <summary>
        /// Image type codes. GetResultData accepts only JPEG and OMR_RESULT and rejects every other
        /// reported type.
        /// </summary>
        public const int DS_IMAGE_TYPE_JPC = 2;
        public const int DS_IMAGE_TYPE_TIFF_BW = 3;
        public const int DS_IMAGE_TYPE_TIFF_GRAYSCALE = 5;
        public const int DS_IMAGE_TYPE_BMP = 6;
        public const int DS_IMAGE_TYPE_OMR_RESULT = 100;
        #endregion Parameter settings of IP board

        #region Parameter settings of Image Processor
        /// <summary>
        /// Image processor keys, which are also plain integer parameter ids.
        /// </summary>
        public const int DS_CONFIG_IP_INTEGER_SUBSAMPLING_H = 0x100A;
        public const int DS_CONFIG_IP_INTEGER_SUBSAMPLING_V = 0x100B;
        public const int DS_CONFIG_IP_INTEGER_SOFT_START_ENABLE = 0x1004;
        public const int DS_CONFIG_IP_INTEGER_SOFT_START_DURATION = 0x1005;
        public const int DS_CONFIG_IP_INTEGER_SOFT_START_INTERVAL = 0x1006;
        public const int DS_CONFIG_IP_INTEGER_START_LINES = 0x1007;
        public const int DS_CONFIG_IP_INTEGER_STOP_LINES = 0x1008;
        public const int DS_CONFIG_IP_INTEGER_LINE_LENGTH = 0x1001;
        public const int DS_CONFIG_IP_INTEGER_MAX_HEIGHT = 0x1009;
        public const int DS_CONFIG_IP_INTEGER_HORIZONTAL_FLIP = 0x1040;
        public const int DS_CONFIG_IMAGE_INTEGER_HORIZONTAL_RESOLUTION = 0x8010;
        public const int DS_CONFIG_IMAGE_INTEGER_VERTICAL_RESOLUTION = 0x8011;
        #endregion Parameter settings of Image Processor
        #endregion Constants

        #region Import functions
        #region Device management
        /// <summary>
        /// All imports use the Cdecl convention. Each returns a status code that the wrappers
        /// compare with IE5G_OK.
        /// </summary>
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_initialize_device(
            int device_id);

        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_close_device(
            int device_id);

        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_ip_reset(
            int device_id,
            int reset_mode);
        #endregion Device management

        #region Device configuration
        /// <summary>
        /// The three setters differ only in how many addressing ids (camera, image, free field or
        /// barcode) come before the key and value.
        /// </summary>
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_set_ip_parameter_integer(
            int device_id,
            int camera_id,
            int parameter,
            int value);

        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_set_image_parameter_integer(
            int device_id,
            int camera_id,
            int image_id,
            int parameter,
            int value);

        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_set_free_field_parameter_integer(
            int device_id,
            int camera_id,
            int image_id,
            int free_field_id,
            int parameter,
            int value);
        #endregion Device configuration

        #region Device control
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_ip_start(
            int device_id);

        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_set_destination_bin(
            int device_id,
            int document_number,
            int destination);
        #endregion Device control

        #region Device result
        /// <summary>
        /// The ref IntPtr arguments are pointer-sized out slots that the native side fills.
        /// </summary>
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_wait_for_image_ready(
                       int device_id,
                       int timeout_ms,
                       ref IntPtr ip_status,
                       ref IntPtr queue_length,
                       ref IntPtr queue_capacity);

        /// <summary>
        /// The extended wait also reports camera and transporter status. Of these, the wrapper
        /// reads only the transporter status.
        /// </summary>
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_wait_for_image_ready_ex(
          int device_id,
          int timeout_ms,
          ref IntPtr ip_status,
          ref IntPtr queue_length,
          ref IntPtr queue_capacity,
          ref IntPtr camera_status,
          ref IntPtr transporter_status,
          ref IntPtr reserved_1,
          ref IntPtr reserved_2);

        /// <summary>
        /// On success, image_buffer points to native memory sized by image_buffer_size.
        /// GetResultData hands that memory back through ds_dispose_buffer after copying it.
        /// </summary>
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_get_image(
             int device_id,
             ref IntPtr document_id,
             ref IntPtr camera_id,
             ref IntPtr image_id,
             ref IntPtr image_buffer,
             ref IntPtr image_buffer_size,
             ref IntPtr image_height,
             ref IntPtr image_width,
             ref IntPtr image_type,
             ref IntPtr leading_edge_ms,
             ref IntPtr trailing_edge_ms,
             ref IntPtr queue_length,
             ref IntPtr queue_capacity,
             ref IntPtr image_processing_status);

        /// <summary>
        /// Releases a buffer returned by ds_get_image or ds_paper_track_direct. Buffers must not be
        /// read after this call.
        /// </summary>
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_dispose_buffer(
            IntPtr buffer);
        #endregion Device result

        #region Device backpack
        /// <summary>
        /// A byte[] argument is marshalled as a pointer to the array data for the length of the
        /// call.
        /// </summary>
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_send_image_to_board(
              int device_id,
              int camera_no,
              int document_id,
              byte[] image_buffer,
              ushort image_width,
              ushort image_height,
              byte no_of_comp,
              byte horizontal_subsampling,
              byte vertical_subsampling,
              int image_data_type);

        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_get_log(
            int device_id,
            ref IntPtr log_buffer,
            ref IntPtr log_size);

        /// <summary>
        /// Sends a raw command to the transporter. The response arrives as a native buffer plus its
        /// size, which the caller later releases with ds_dispose_buffer.
        /// </summary>
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_paper_track_direct(
            int device_id,
            int time_out,
            byte[] command,
            int size_of_command,
            ref IntPtr response,
            ref IntPtr size_of_response);

        /// <summary>
        /// max_speed is an out value. ConfigureCamera copies it to the caller.
        /// </summary>
        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_configure_camera(
            int device_id,
            int camera_id,
            int dpi_resolution,
            int transporter_speed,
            int reverse_direction,
            ref IntPtr max_speed);

        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_ip_stop(
            int deviceId);

        [DllImport(libraryName, CallingConvention = CallingConvention.Cdecl)]
        static extern private int ds_set_bar_code_parameter_integer(
            int device_id,
            int camera_id,
            int image_id,
            int bar_code_id,
            int parameter,
            int value);
        #endregion Device backpack
        #endregion Import functions

        /// <summary>
        /// The device is not touched here; InitializeDevice opens it.
        /// </summary>
        public HemeraSS()
        {
            initialized = false;
        }

        #region Tools
        /// <summary>
        /// The fixed 300 DPI used for camera configuration, so callers can convert sizes with the
        /// same resolution.
        /// </summary>
        public int GetDPI()
        {
            return DPI;
        }

        /// <summary>
        /// Fetches the native log and writes it to a timestamped text file in the current working
        /// directory. It needs no initialized device and is called by the wrappers before they
        /// throw. Its own failures throw DeviceException. Because the wrappers call it while
        /// handling an error, such a failure replaces the error being reported.
        /// </summary>
        public void DownloadLog()
        {
            IntPtr logBuffer = IntPtr.Zero;
            IntPtr bufferSize = IntPtr.Zero;

            try
            {
                int status = ds_get_log(deviceId, ref logBuffer, ref bufferSize);

                if (status != IE5G_OK)
                {
                    throw new MidaTia.DeviceException(string.Format("Error while downloading log (error code: {0})", status));
                }

                // A zero or negative size throws instead of producing an empty file. (int) on an
                // IntPtr throws OverflowException if a 64-bit value exceeds the int range.
                if ((int)bufferSize <= 0)
                {
                    throw new MidaTia.DeviceException("Received empty log buffer.");
                }

                byte[] data = new byte[(int)bufferSize];

                // Copies the native bytes into managed memory before they are decoded and written.
                Marshal.Copy(logBuffer, data, 0, (int)bufferSize);

                // The name has one-second resolution. WriteAllText overwrites an existing file, so
                // two downloads in the same second leave only the second log.
                var name = "log_" + DateTime.Now.ToString("yyyyMMddHHmmss") + ".txt";

                // Encoding.Default is the system ANSI code page on .NET Framework and UTF-8 on
                // .NET Core and later.
                string dataInString = Encoding.Default.GetString(data);
                File.WriteAllText(name, dataInString);
            }
            catch (DllNotFoundException)
            {
                // Rethrows with the library name in the message. Only this exception type is
                // wrapped; DeviceException and other errors pass through unchanged.
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }
        #endregion Tools

        #region Device management
        #region Device configuration
        /// <summary>
        /// Writes one integer IP-board parameter for a camera. On nonzero status it downloads the
        /// log and throws with the code.
        /// </summary>
        public void SetIpParameter(int cameraId, int parameter, int value)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                int status = ds_set_ip_parameter_integer(deviceId, cameraId, parameter, value);

                if (status != IE5G_OK)
                {
                    // The log is fetched before throwing so the device's own account of the
                    // failure is saved next to the status code.
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while setting up IP board parameter (error code: {0})", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Same as SetIpParameter, but addressed per camera and image id through
        /// ds_set_image_parameter_integer.
        /// </summary>
        public void SetImageParameter(int cameraId, int imageId, int parameter, int value)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                int status = ds_set_image_parameter_integer(deviceId, cameraId, imageId, parameter, value);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while setting up camera parameter (error code: {0})", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Opens the device and flips the initialized flag. This must come before the
        /// configuration, control and result methods. A second call on the same instance throws,
        /// even after CloseDevice.
        /// </summary>
        public void InitializeDevice()
        {
            if (initialized)
            {
                throw new MidaTia.DeviceException("Device already initialized");
            }

            try
            {
                // No log is downloaded on this failure, unlike the other wrappers.
                int status = ds_initialize_device(deviceId);

                if (status != IE5G_OK)
                {
                    throw new MidaTia.DeviceException(string.Format("Error while initializing device ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }

            // Reached only when the native call returned IE5G_OK. Any exception leaves the flag
            // false, so initialization can be retried.
            initialized = true;
        }

        /// <summary>
        /// Skips the initialized check and leaves the flag unchanged, unlike the other operations.
        /// </summary>
        public void CloseDevice()
        {
            try
            {
                int status = ds_close_device(deviceId);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while closing device ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Starts native image processing. The wait and result methods only have data to return
        /// once this has been called.
        /// </summary>
        public void IpStart()
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                int status = ds_ip_start(deviceId);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while starting image process ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Stops image processing. It follows the same check, log and throw pattern as IpStart.
        /// </summary>
        public void IpStop()
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                int status = ds_ip_stop(deviceId);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while stopping image process ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Addresses one free field of one image on one camera. The key normally comes from the OMR
        /// free-field constants.
        /// </summary>
        public void SetFreeFieldParameter(int cameraId, int imageId, int freeFieldId, int parameter, int value)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                int status = ds_set_free_field_parameter_integer(deviceId, cameraId, imageId, freeFieldId, parameter, value);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while setting Free Field parameter ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Addresses one barcode area of one image on one camera. The key normally comes from the
        /// OMR barcode constants.
        /// </summary>
        public void SetBarcodeParameter(int cameraId, int imageId, int barcodeId, int parameter, int value)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                int status = ds_set_bar_code_parameter_integer(deviceId, cameraId, imageId, barcodeId, parameter, value);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while setting bar code parameter ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }
        #endregion Device management

        #region Device control
        /// <summary>
        /// Blocks up to the timeout until the native queue has an image. It returns nothing; the
        /// data is fetched with GetResultData.
        /// </summary>
        public void WaitForImageReady(int timeoutMiliseconds)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                IntPtr ip_status = IntPtr.Zero;
                // All three out values land in one discarded variable; only the returned code
                // decides the outcome.
                int result = ds_wait_for_image_ready(deviceId, timeoutMiliseconds,
                    ref ip_status, ref ip_status, ref ip_status);

                // Checked before the general error test so a timeout becomes TimeoutException
                // without a log download.
                if (result == IE5G_ERROR_TIMEOUT) throw new TimeoutException("Timeout reached");
                if (result != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while waiting for image ({0}).", result));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Like WaitForImageReady, but it also reads the transporter status so the end of a batch
        /// can be told apart from an error.
        /// </summary>
        public void WaitForImageReadyEx(int timeoutMiliseconds)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                IntPtr ip_status = IntPtr.Zero;
                IntPtr transporterStatus;
                transporterStatus = IntPtr.Zero;

                // Every output except the transporter status is written into the same discarded
                // variable.
                int result = ds_wait_for_image_ready_ex(deviceId, timeoutMiliseconds,
                    ref ip_status, ref ip_status, ref ip_status, ref ip_status, ref transporterStatus, ref ip_status, ref ip_status);

                // Tested before the return code, so an end-of-batch status raises
                // EndOfBatchException even if the call also timed out or failed.
                if ((int)transporterStatus == IE5G_TRANSPORTER_END_OF_BATCH) throw new MidaTia.EndOfBatchException("No more documents to scan.");
                if (result == IE5G_ERROR_TIMEOUT) throw new TimeoutException("Timeout reached");
                // A negative transporter status is an error even when the call returned IE5G_OK.
                // For example, a result of 0 with a status of -59 throws a DeviceException whose
                // message shows code 0.
                if (result != IE5G_OK || (int)transporterStatus < 0)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while waiting for image ({0}).", result));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }
        #endregion Device control
        #endregion Device management

        #region Device result
        /// <summary>
        /// Takes the next result from the native queue, copies it into a managed array and frees
        /// the native buffer. The bytes are returned as ImageResultData for JPEG or OmrResultData
        /// for an OMR result.
        /// </summary>
        public MidaTia.ResultData GetResultData()
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            IntPtr dummy = IntPtr.Zero;
            IntPtr imageBuffer = IntPtr.Zero;
            IntPtr cameraId = IntPtr.Zero;
            IntPtr imageId = IntPtr.Zero;
            IntPtr documentId = IntPtr.Zero;
            IntPtr bufferSize = IntPtr.Zero;
            IntPtr imageType = IntPtr.Zero;

            try
            {
                // Only the document id, camera id, buffer, size and type are kept. Height, width,
                // timing and queue outputs all go to the dummy variable.
                int result = ds_get_image(deviceId, ref documentId, ref cameraId, ref imageId,
                    ref imageBuffer, ref bufferSize, ref dummy, ref dummy, ref imageType, ref dummy, ref dummy, ref dummy,
                    ref dummy, ref dummy);

                if (result != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while receiving image ({0}).", result));
                }

                // Rejects a zero or negative size before allocating. As in DownloadLog, a value
                // too large for int throws OverflowException.
                if ((int)bufferSize <= 0)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException("Received empty image buffer.");
                }

                // Copy first, then dispose. The managed array must be filled before the native
                // buffer is freed, because the pointer is invalid afterwards.
                byte[] imageData = new byte[(int)bufferSize];

                Marshal.Copy(imageBuffer, imageData, 0, (int)bufferSize);

                // The buffer is freed before the type check, so a result of unknown type still
                // releases its native memory before throwing.
                result = ds_dispose_buffer(imageBuffer);

                if (result != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while receiving image ({0}).", result));
                }

                // The type decides which result class wraps the same raw bytes. For example, type
                // 100 yields OmrResultData and type 1 yields ImageResultData.
                switch ((int)imageType)
                {
                    case DS_IMAGE_TYPE_JPEG:
                        // The camera id is cast straight to the Camera enum. A C# enum cast
                        // accepts any integer, so no range check happens here.
                        return new MidaTia.ImageResultData((int)documentId, (MidaTia.ZalbevioWrapper.Camera)(int)cameraId, imageData);
                    case DS_IMAGE_TYPE_OMR_RESULT:
                        return new MidaTia.OmrResultData((int)documentId, (MidaTia.ZalbevioWrapper.Camera)(int)cameraId, imageData);
                    default:
                        throw new MidaTia.DeviceException("Received data of wrong type");
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }
        #endregion Device result

        #region Device backpack
        /// <summary>
        /// Resets the IP board using a fixed reset mode that callers cannot choose.
        /// </summary>
        public void ResetIpBoard()
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                int status = ds_ip_reset(deviceId, 5);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while reseting IP board ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Sends a caller-supplied image buffer to the board together with its geometry and type.
        /// The arguments are passed unchanged; the byte parameters limit component and subsampling
        /// counts to 0–255.
        /// </summary>
        public void SendImageToBoard(int cameraId, int documentId,
            byte[] imageBuffer, ushort imageWidth, ushort imageHeight, byte numberOfComponents,
            byte horizontalSubsampling, byte verticalSubsampling, int imageDataType)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                int status = ds_send_image_to_board(deviceId, cameraId, documentId, imageBuffer, imageWidth, imageHeight, numberOfComponents,
                   horizontalSubsampling, verticalSubsampling, imageDataType);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while sending image to IP board ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Tells the device which destination pocket a given document number should go to.
        /// </summary>
        public void PaperTrackSort(int documentNumber, int destinationPocket)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                int status = ds_set_destination_bin(deviceId, documentNumber, destinationPocket);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while sorting document ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Sends raw command bytes to the transporter and replaces response with a copy of the
        /// reply. The timeout defaults to 2000 ms. A null command throws NullReferenceException at
        /// command.Length before any native call.
        /// </summary>
        public void SendCommandToTransporter(byte[] command, ref byte[] response, int timeout = 2000)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                IntPtr responseBuffer;
                responseBuffer = IntPtr.Zero;
                IntPtr responseSize = IntPtr.Zero;

                int status = ds_paper_track_direct(deviceId, timeout,
                    command, command.Length,
                    ref responseBuffer, ref responseSize);

                // Allocated from the reported size before the status is checked, so the caller's
                // response is replaced even when an exception follows. A negative size throws
                // OverflowException here.
                response = new byte[(int)responseSize];

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while sending command to transporter ({0}).", status));
                }

                // An empty reply counts as an error, so every successful command returns at least
                // one byte.
                if ((int)responseSize <= 0)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException("Received empty response from transporter.");
                }

                // The reply is copied out before the native buffer is released below.
                Marshal.Copy(responseBuffer, response, 0, (int)responseSize);

                // Releases the reply buffer. A failure here still throws, even though response
                // already holds the copied reply.
                status = ds_dispose_buffer(responseBuffer);

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while sending command to transporter ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Configures a camera at the class's fixed DPI and returns through maxSpeed the speed
        /// limit reported by the library.
        /// </summary>
        public void ConfigureCamera(int cameraId, int transporterSpeed,
            bool reverseDirection, ref int maxSpeed)
        {
            if (!initialized)
            {
                throw new MidaTia.DeviceException("Device not initialized");
            }

            try
            {
                IntPtr resultSpeed;
                resultSpeed = IntPtr.Zero;

                // Convert.ToInt32 maps true to 1 and false to 0 for the native flag.
                int reverseMode = Convert.ToInt32(reverseDirection);

                int status = ds_configure_camera(deviceId, cameraId, HemeraSS.DPI, transporterSpeed,
                    reverseMode, ref resultSpeed);

                // Assigned before the status check, so maxSpeed is overwritten even when the call
                // fails and throws.
                maxSpeed = (int)resultSpeed;

                if (status != IE5G_OK)
                {
                    DownloadLog();
                    throw new MidaTia.DeviceException(string.Format("Error while sending command to transporter ({0}).", status));
                }
            }
            catch (DllNotFoundException)
            {
                throw new DllNotFoundException("Error while accessing: " + libraryName);
            }
        }

        /// <summary>
        /// Sends three ASCII commands to the transporter in a fixed order, each with a 4000 ms
        /// timeout. It has no initialized check of its own and relies on SendCommandToTransporter's
        /// check. Each reply overwrites response and is not inspected.
        /// </summary>
        public void ConfigureTransporter(int transportedSpeed, int heightInCentimeters)
        {
            byte[] commandSpeed, commandHeight, commandOptions;
            byte[] response = new byte[0];

            // set transport speed
            commandSpeed = Encoding.ASCII.GetBytes(string.Format("GS{0}\r", transportedSpeed / 100));
            // The speed is divided by 100 using integer division. For example, 1250 becomes the
            // command "GS12\r".
            SendCommandToTransporter(commandSpeed, ref response, 4000);

            // A fixed command string sent unchanged between the speed and height commands.
            commandOptions = Encoding.ASCII.GetBytes("UPpg16\r");
            SendCommandToTransporter(commandOptions, ref response, 4000);

            // The height is inserted as a whole number, so 30 gives "PAl30s0m0d01d\r".
            commandHeight = Encoding.ASCII.GetBytes(string.Format("PAl{0}s0m0d01d\r", heightInCentimeters));
            SendCommandToTransporter(commandHeight, ref response, 4000);
        }
        #endregion Device backpack
    }
}
