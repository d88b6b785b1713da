/*
 * Holds the pages of one recognition run with its OperationStatus, and supplies the text,
 * confidence and box helpers that Line, Paragraph and Word call. Text and Confidence are filled
 * from Pages on first read and then cached. GetText joins pieces and tidies punctuation,
 * GetConfidence takes a plain mean, and the SetBoundingBox overloads turn a list or four numbers
 * into an area's Top, Left, Bottom and Right.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace Zalbevio.Remark.Cloud.Vision.Results {

  public enum OperationStatus {
    NotStarted,
    Running,
    Failed,
    Succeeded,
    InvalidUri,
    RateLimitExceeded,
    TimeOut,
    CreditsExhausted,
    Unauthorized,
    Cancelled,
    PaymentRequired,
    BadRequest
  }

  public class Result {

    public List<Page> Pages = new List<Page>();

    public OperationStatus Status;

    private string _Text = string.Empty;

    private double _Confidence = -1;

    #region "Native"

    public string Text {
      get {
        if (string.IsNullOrEmpty(_Text) && Pages.Any()) {
          // Pages are separated by a line holding a single dash. Pages added later are not
          // reflected unless Text is first set back to empty.
          _Text = GetText(Array.ConvertAll(Pages.ToArray(), element => element.Text).ToList(), Environment.NewLine + "-" + Environment.NewLine);
        }

        return _Text;
      }

      set => _Text = value;
    }

    public double Confidence {
      get {
        // Compares exactly with -1; with no pages, the value stays -1.
        if (_Confidence == -1 && Pages.Any())
          _Confidence = GetConfidence(Array.ConvertAll(Pages.ToArray(), element => element.Confidence).ToList());

        return _Confidence;
      }

      set => _Confidence = value;
    }

    #endregion

    public Result() {
    }

    public string ToJson() => JsonConvert.SerializeObject(this);

    internal Result(OperationStatus status) => Status = status;

    /// <summary>
    /// Appends the delimiter after every item, then cuts the last one off. For example, ["a", "b"]
    /// with " " gives "a b " and then "a b"; an empty list gives an empty string.
    /// </summary>
    internal static string GetText(List<string> items, string delimiter) {
      var _Text = string.Empty;
      foreach (var _Item in items) {
        _Text += _Item + delimiter;
      }

      if (_Text.Length >= delimiter.Length)
        _Text = _Text.Substring(0, _Text.Length - delimiter.Length);

      _Text = FormatPunctuation(_Text);
      return _Text;
    }

    // Multiple OCR implementations tend to insert spaces around commas, semicolons, periods, etc.
    // This is a generic algorithm to fix these problems.
    private static string FormatPunctuation(string text) {
      // Each Replace removes only one space per match, so "a  ," becomes "a ,".
      return text.Replace(" ,", ",").
                             Replace(" ;", ";").
                             Replace(" .", ".").
                             Replace(" ?", "?").
                             Replace(" !", "!").
                             Replace("$ ", "$").
                             Replace(" %", "%").
                             Replace(" '", "'");
    }

    /// <summary>
    /// Casts each Google Vision word confidence to double and averages them through the overload
    /// below.
    /// </summary>
    internal static double GetConfidence(List<Google.Cloud.Vision.V1.Word> words)
      => GetConfidence(words.Select(_Word => (double)_Word.Confidence).ToList());

    /// <summary>
    /// Returns the arithmetic mean, so 0.9 and 0.7 give 0.8; an empty list gives 0, not the -1
    /// unset marker.
    /// </summary>
    internal static double GetConfidence(List<double> items) {
      double _Confidence = 0;

      if (items.Any()) {
        foreach (var _Item in items) {
          _Confidence += _Item;
        }

        _Confidence /= items.Count;
      }

      return _Confidence;
    }

    /// <summary>
    /// Missing trailing entries become -1. A two-value list sets Top and Left and leaves Bottom and
    /// Right at -1; entries past the fourth are ignored.
    /// </summary>
    internal static void SetBoundingBox(IList<double> box, Base area) {
      var _Top = box.Any() ? box[0] : -1;
      var _Left = box.Count > 1 ? box[1] : -1;
      var _Bottom = box.Count > 2 ? box[2] : -1;
      var _Right = box.Count > 3 ? box[3] : -1;

      SetBoundingBox(_Top, _Left, _Bottom, _Right, area);
    }

    internal static void SetBoundingBox(IList<double?> box, Base area) {
      // Works like the overload above, except that a null entry also becomes -1.
      var _Top = box.Any() ? box.ElementAt(0) ?? -1 : -1;
      var _Left = box.Count > 1 ? box.ElementAt(1) ?? -1 : -1;
      var _Bottom = box.Count > 2 ? box.ElementAt(2) ?? -1 : -1;
      var _Right = box.Count > 3 ? box.ElementAt(3) ?? -1 : -1;

      SetBoundingBox(_Top, _Left, _Bottom, _Right, area);
    }

    internal static void SetBoundingBox(double top, double left, double bottom, double right, Base area) {
      area.Top = top;
      area.Left = left;
      area.Bottom = bottom;
      area.Right = right;
    }
  }
}
