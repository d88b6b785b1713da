/*
 * Models a recognized word as a bounding box plus its Symbols. The hiding Text and Confidence
 * members, on first read while empty or exactly -1, join the symbol texts with no separator or
 * average the symbol confidences, then keep that cached value.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Zalbevio.Remark.Cloud.Vision.Results {
  public class Word : Base {

    public List<Symbol> Symbols = new List<Symbol>();

    #region "Native"

    new public string Text {
      get {
        if (string.IsNullOrEmpty(base.Text) && Symbols.Any()) {
          base.Text = Result.GetText(Array.ConvertAll(Symbols.ToArray(), element => element.Text).ToList(), string.Empty);
        }

        return base.Text;
      }

      set => base.Text = value;
    }

    new public double Confidence {
      get {
        if (base.Confidence == -1 && Symbols.Any())
          base.Confidence = Result.GetConfidence(Array.ConvertAll(Symbols.ToArray(), element => element.Confidence)
                                                      .ToList());

        return base.Confidence;
      }

      set => base.Confidence = value;
    }

    #endregion
    public Word() {
    }

    public Word(double top, double left, double bottom, double right) => Result.SetBoundingBox(top, left, bottom, right, this);

    internal Word(IList<double?> box) => Result.SetBoundingBox(box, this);

    public Word(IList<double> box) => Result.SetBoundingBox(box, this);

    /// <summary>
    /// Parses a comma-separated top, left, bottom, right string with double.Parse, which uses the
    /// current culture and throws on a non-numeric part.
    /// </summary>
    public Word(string box) => Result.SetBoundingBox(box.Split(',').Select(x => double.Parse(x)).ToList(), this);
  }
}
