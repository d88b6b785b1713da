/*
 * The smallest recognised unit. It adds only constructors that set its box, so its text and
 * confidence come solely from Base and whatever a caller assigns.
 */
using System.Collections.Generic;

namespace Zalbevio.Remark.Cloud.Vision.Results
{
    public class Symbol : Base
    {
        public Symbol()
        {

        }

        internal Symbol(IList<double> box)
        {
            Result.SetBoundingBox(box, this);
        }

        public Symbol(double top, double left, double bottom, double right)
        {
            Result.SetBoundingBox(top, left, bottom, right, this);
        }
    }
}
