/*
 * A recognised line of text that owns a list of Word items. When no text or confidence was set, it
 * fills them from its words on first read. The hiding properties compute lazily and store the
 * result in Base, so later reads return the stored value. Its constructors pass box data in
 * several forms to Result.SetBoundingBox.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Zalbevio.Remark.Cloud.Vision.Results
{
    public class Line : Base
    {
        /// <summary>
        /// A public, mutable list; words added after Text has been read do not change the text
        /// already stored.
        /// </summary>
        public List<Word> Words = new List<Word>();

        /// <summary>
        /// Declared with new, so code holding the object as a Base sees only the stored text and
        /// never triggers this computation.
        /// </summary>
        public new string Text
        {
            get
            {
                if (string.IsNullOrEmpty(base.Text) && Words.Any())
                {
                    // Joins the word texts with a single space through Result.GetText and stores
                    // the result. If that result is empty, nothing is kept, and it is rebuilt on
                    // the next read.
                    base.Text = Result.GetText(Array.ConvertAll(Words.ToArray(), element => element.Text).ToList(), " ");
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
                // -1 is Base's unset sentinel. If the computed value is not positive, Base's
                // setter discards it, so it is recomputed on every later read.
                if (base.Confidence == -1 && Words.Any())
                {
                    base.Confidence = Result.GetConfidence(Array.ConvertAll(Words.ToArray(), element => element.Confidence).ToList());
                }
                return base.Confidence;
            }

            set
            {
                base.Confidence = value;
            }
        }

        public Line()
        {
        }

        internal Line(IList<double> box)
        {
            Result.SetBoundingBox(box, this);
        }

        internal Line(IList<double?> box)
        {
            Result.SetBoundingBox(box, this);
        }

        public Line(double top, double left, double bottom, double right)
        {
            Result.SetBoundingBox(top, left, bottom, right, this);
        }

        internal Line(string box)
        {
            // Splits on every comma and parses each piece with the current culture. A piece that
            // is not a number, or that is written in another culture's format, makes Double.Parse
            // throw.
            Result.SetBoundingBox(box.Split(',').ToList().Select(x => Double.Parse(x)).ToList(), this);
        }
    }
}
