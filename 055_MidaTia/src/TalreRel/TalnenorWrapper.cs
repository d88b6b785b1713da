/*
 * Turns template fields into the integer parameters the device expects and writes them one by one.
 * Barcode converts a template barcode field into a pixel box, a numeric type code and an
 * orientation, while FreeField holds seven raw values. Each has a SendToIP that loads its values
 * into a key-to-value Dictionary and passes every pair to the device for a given camera, image
 * slot and field slot.
 */
using System;
using System.Collections.Generic;
using Zalbevio.Remark;

namespace TalreRel
{   
    internal class Barcode
    {
        //255 - no barcode
        //1 - EAN 13
        //2 - EAN 8
        //4 - 2 of 5 Interleaved
        //5 - UPC A
        //6 - UPC E
        //7 - Code 128
        //8 - Code 39
        //9 - POSTNET
        //10 - Pharmacode
        public Barcode(Zalbevio.Remark.BarcodeField field, int deviceDPI)
        {
            // Page size goes from inches to device pixels so that the field edges, rescaled with
            // the device DPI, can be mirrored against it.
            int templateWidthInPixels = Tools.InchesToPixels(field.Fields.Page.Pages.Template.PageWidth, deviceDPI);
            int tempplateHeighInPixels = Tools.InchesToPixels(field.Fields.Page.Pages.Template.PageHeight, deviceDPI);

            // Each edge is measured from the opposite page edge, which turns the box by 180
            // degrees: on a 2200-pixel-high page, a field whose rescaled Top is 200 and Bottom 300
            // becomes top 1900 and bottom 2000.
            top = tempplateHeighInPixels - Tools.RescaleLengthInPixels(field.Bottom, deviceDPI, 100);
            bottom = tempplateHeighInPixels - Tools.RescaleLengthInPixels(field.Top, deviceDPI, 100);
            left = templateWidthInPixels - Tools.RescaleLengthInPixels(field.Right, deviceDPI, 100);
            right = templateWidthInPixels - Tools.RescaleLengthInPixels(field.Left, deviceDPI, 100);

            // Any field type without a branch here gets 255, the no-barcode code.
            if (field.Type == Zalbevio.Remark.Template.BarcodeFieldType.Code128)
                type = 7;
            else if (field.Type == Zalbevio.Remark.Template.BarcodeFieldType.Code39)
                type = 8;
            else if (field.Type == Zalbevio.Remark.Template.BarcodeFieldType.Code32) // Code 32, the Italian Pharmacode
                type = 10;
            else if (field.Type == Zalbevio.Remark.Template.BarcodeFieldType.Postnet)
                type = 9;
            else if (field.Type == Zalbevio.Remark.Template.BarcodeFieldType.UPCA)
                type = 5;
            else if (field.Type == Zalbevio.Remark.Template.BarcodeFieldType.UPCE)
                type = 6;
            else if (field.Type == Zalbevio.Remark.Template.BarcodeFieldType.Interleaved2of5)
                type = 4;
            else if (field.Type == Zalbevio.Remark.Template.BarcodeFieldType.EAN13)
                type = 1;
            else
                type = 255;

            if (field.Orientation == Zalbevio.Remark.Template.FieldOrientation.Vertical)
                orientationInDegrees = 90;
            else
                orientationInDegrees = 0;

            // The added 180 goes with the mirrored box, so horizontal fields end at 180 and
            // vertical ones at 270.
            orientationInDegrees += 180;
        }

        /// <summary>
        /// Empty placeholder: type 255 with a zero box and no rotation.
        /// </summary>
        public Barcode()
        {
            type = 255;
            orientationInDegrees = 0;
            left = 0;
            top = 0;
            right = 0;
            bottom = 0;
        }

        public void SendToIP(ref HemeraSS device, int cameraId, int imageId, int barcodeId)
        {
            // Dictionary.Add throws if two of these constants share a value; the send order
            // follows Dictionary enumeration, which the library leaves unspecified.
            Dictionary<int, int> parameters = new Dictionary<int, int>();
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_ORIENTATION, orientationInDegrees);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_LEFT, left);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_TOP, top);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_RIGHT, right);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_BOTTOM, bottom);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_BARCODE_TYPE, type);

            foreach (var parameter in parameters)
            {
                // barcodeId picks the device's barcode slot; SendPageToCamera passes consecutive
                // values starting at 0.
                device.SetBarcodeParameter(cameraId, imageId, barcodeId, parameter.Key, parameter.Value);
            }
        }

        /// <summary>
        /// Bound of 16 barcode slots, held as a mutable static.
        /// </summary>
        public static int maxBarcodeCount = 16;

        private int orientationInDegrees;
        private int left;
        private int top;
        private int right;
        private int bottom;

        //255 - no barcode
        //1 - EAN 13
        //2 - EAN 8
        //4 - 2 of 5 Interleaved
        //5 - UPC A
        //6 - UPC E
        //7 - Code 128
        //8 - Code 39
        //9 - POSTNET
        //10 - Pharmacode
        private int type;
    }



    internal class FreeField
    {
        /// <summary>
        /// Arguments come in left, right, top, bottom order, unlike the left, top, right, bottom
        /// order Barcode sends; values are stored unconverted.
        /// </summary>
        public FreeField(int enable, int left, int right, int top, int bottom, int refVal0, int refVal1)
        {
            this.enable = enable;
            this.left = left;
            this.right = right;
            this.top = top;
            this.bottom = bottom;
            this.refVal0 = refVal0;
            this.refVal1 = refVal1;
        }

        /// <summary>
        /// Default is a disabled field with every value 0.
        /// </summary>
        public FreeField()
        {
            enable = 0;
            left = 0;
            right = 0;
            top = 0;
            bottom = 0;
            refVal0 = 0;
            refVal1 = 0;
        }

        /// <summary>
        /// Same pattern as Barcode.SendToIP, with freeFieldId selecting the device's free-field
        /// slot through SetFreeFieldParameter.
        /// </summary>
        public void SendToIP(ref HemeraSS device, int cameraId, int imageId, int freeFieldId)
        {
            Dictionary<int, int> parameters = new Dictionary<int, int>();
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_ENABLE, enable);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_LEFT, left);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_RIGHT, right);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_TOP, top);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_BOTTOM, bottom);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_REF_VAL_0, refVal0);
            parameters.Add(HemeraSS.IE5G_CONFIG_IMAGE_INTEGER_OMR_FREE_FIELD_REF_VAL_1, refVal1);

            foreach (var parameter in parameters)
            {
                device.SetFreeFieldParameter(cameraId, imageId, freeFieldId, parameter.Key, parameter.Value);
            }
        }

        /// <summary>
        /// Bound of 54 free-field slots, held as a mutable static.
        /// </summary>
        public static int maxFreeFieldCount = 54;

        private int enable;
        private int left;
        private int right;
        private int top;
        private int bottom;
        private int refVal0;
        private int refVal1;
    }
}
