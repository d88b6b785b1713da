/*
 * Models a recognized paragraph as a bounding box plus its Words. The hiding Text and Confidence
 * members are filled from the words on first read while empty or near -1, and the cached values
 * stay after that.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Zalbevio.Remark.Cloud.Vision.Results {
  public class Paragraph : Base {
    public List<Word> Words = new List<Word>();

    #region "Native"

    new public string Text {
      get {
        if (string.IsNullOrEmpty(base.Text) && Words.Any()) {
          // Words are joined with single spaces before punctuation is tidied, so ["Hi", ","]
          // becomes "Hi,".
          base.Text = Result.GetText(Array.ConvertAll(Words.ToArray(), element => element.Text).ToList(), " ");
        }

        return base.Text;
      }

      set => base.Text = value;
    }

    new public double Confidence {
      get {
        if (Math.Abs(base.Confidence - -1) < 0.001 && Words.Any())
          base.Confidence = Result.GetConfidence(Array.ConvertAll(Words.ToArray(), element => element.Confidence)
                                                      .ToList());

        return base.Confidence;
      }

      set => base.Confidence = value;
    }

    #endregion
    public Paragraph() {
    }

    public Paragraph(double top, double left, double bottom, double right) => Result.SetBoundingBox(top, left, bottom, right, this);

    internal Paragraph(IList<double?> box) => Result.SetBoundingBox(box, this);

    public Paragraph(IList<double> box) => Result.SetBoundingBox(box, this);

    /// <summary>
    /// Parses a comma-separated top, left, bottom, right string; fewer than four values leave the
    /// missing sides at -1.
    /// </summary>
    public Paragraph(string box) => Result.SetBoundingBox(box.Split(',').Select(x => double.Parse(x)).ToList(), this);
  }
}
