/*
 * A page that aggregates Line items, mirroring Line one level up. Its text joins the line texts
 * with Environment.NewLine, and its confidence combines the line confidences; each is computed on
 * first read and then stored. Reading a page can therefore trigger each line's own lazy
 * computation from its words.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Zalbevio.Remark.Cloud.Vision.Results
{
    public class Page : Base
    {
        public List<Line> Lines = new List<Line>();

        public new string Text
        {
            get
            {
                if (string.IsNullOrEmpty(base.Text) && Lines.Any())
                {
                    // The array is typed as Line, so element.Text goes through Line's hiding
                    // property, and a line without set text gets it built from its words here.
                    base.Text = Result.GetText(Array.ConvertAll(Lines.ToArray(), element => element.Text).ToList(), Environment.NewLine);
                }
                return base.Text;
            }

            set
            {
                base.Text = value;
            }
        }

        public new double Confidence
        {
            get
            {
                if (base.Confidence == -1 && Lines.Any())
                {
                    // Each element.Confidence likewise uses Line's property, so line confidences
                    // are computed from their words before being combined here.
                    base.Confidence = Result.GetConfidence(Array.ConvertAll(Lines.ToArray(), element => element.Confidence).ToList());
                }
                return base.Confidence;
            }

            set
            {
                base.Confidence = value;
            }
        }

        public Page()
        {

        }

        internal Page(IList<double> box)
        {
            Result.SetBoundingBox(box, this);
        }

        public Page(double top, double left, double bottom, double right)
        {
            Result.SetBoundingBox(top, left, bottom, right, this);
        }
    }
}
