/*
 * The common shape of every recognised item: text, a confidence that starts at -1 to mean unset,
 * and a rectangle stored as four edges. Width, Height and HasValidLocation are derived from the
 * edges on every read, not stored.
 */
namespace Zalbevio.Remark.Cloud.Vision.Results
{
    public abstract class Base
    {
        /// <summary>
        /// -1 marks "not set"; the Line and Page classes test for exactly this value to decide
        /// whether to compute a confidence from their children.
        /// </summary>
        private double _Confidence = -1;

        public string Text { get; set; } = string.Empty;

        public double Confidence
        {
            get
            {
                return _Confidence;
            }

            set
            {
                // Values of zero or below are silently dropped. Once the confidence is positive it
                // cannot return to -1, and a zero from input leaves it unset.
                if (value > 0)
                {
                    _Confidence = value;
                }
            }
        }

        public double Top { get; set; }

        public double Left { get; set; }

        public double Bottom { get; set; }

        public double Right { get; set; }

        public double Width
        {
            // Example: Left 10 and Right 50 give a width of 40; a Right below Left gives a
            // negative width.
            get { return Right - Left; }
        }

        public double Height
        {
            get { return Bottom - Top; }
        }

        public bool HasValidLocation
        {
            // Both sides must be strictly positive, so a zero-size or inverted box, including the
            // default one whose edges are all zero, counts as having no location.
            get { return Width > 0 && Height > 0; }
        }
    }
}
