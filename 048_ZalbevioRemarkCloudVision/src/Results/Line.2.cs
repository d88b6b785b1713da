/*
 * Models a recognized line as a bounding box plus its Words. Text and Confidence hide the base
 * members with new: on the first read, while still empty or near -1, they are built from the words
 * and then kept. Reads through a Base reference skip this.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Zalbevio.Remark.Cloud.Vision.Results {
  public class Line : Base {
    public List<Word> Words = new List<Word>();

    #region "Native"

    new public string Text {
      get {
        if (string.IsNullOrEmpty(base.Text) && Words.Any()) {
          base.Text = Result.GetText(Array.ConvertAll(Words.ToArray(), element => element.Text).ToList(), " ");
        }

        return base.Text;
      }

      set => base.Text = value;
    }

    new public double Confidence {
      get {
        // The 0.001 tolerance around -1 means a stored value such as -1.0005 still counts as
        // unset.
        if (Math.Abs(base.Confidence - -1) < 0.001 && Words.Any())
          base.Confidence = Result.GetConfidence(Array.ConvertAll(Words.ToArray(), element => element.Confidence)
                                                      .ToList());

        return base.Confidence;
      }

      set => base.Confidence = value;
    }

    #endregion
    public Line() {
    }

    public Line(double top, double left, double bottom, double right) => Result.SetBoundingBox(top, left, bottom, right, this);

    internal Line(IList<double?> box) => Result.SetBoundingBox(box, this);

    public Line(IList<double> box) => Result.SetBoundingBox(box, this);

    /// <summary>
    /// Expects comma-separated numbers in top, left, bottom, right order, such as "10,20,30,40";
    /// double.Parse throws on any part that is not a number.
    /// </summary>
    public Line(string box) => Result.SetBoundingBox(box.Split(',').Select(x => double.Parse(x)).ToList(), this);
  }
}
