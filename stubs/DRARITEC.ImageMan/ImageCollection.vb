' Stand-in for DRARITEC ImageMan's ImageCollection (a list of pages with a current page) and its
' Analyze class (pixel counts, histograms, page tests). Only the members the suite calls.
Namespace DRARITEC.ImageMan

    Public Class ImageCollection
        Implements IEnumerable(Of ImImage), IDisposable

        Private ReadOnly _Images As New List(Of ImImage)
        Private _CurrentImageIndex As Integer

        Public Property ClearOnLoad As Boolean
        ''' <summary>Dispose the pages when the collection is disposed.</summary>
        Public Property AutoDispose As Boolean = True
        Public Property LoadAttributes As Boolean
        Public Property AsyncLoading As Boolean

        Public ReadOnly Property Count As Integer
            Get
                Return _Images.Count
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As ImImage
            Get
                Return _Images(index)
            End Get
            Set(ByVal value As ImImage)
                _Images(index) = value
            End Set
        End Property

        ''' <summary>The index of the current page; -1 when the collection is empty.</summary>
        Public Property CurrentImageIndex As Integer
            Get
                Return If(_Images.Count = 0, -1, Math.Min(_CurrentImageIndex, _Images.Count - 1))
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= _Images.Count Then Throw New ArgumentOutOfRangeException(NameOf(value))
                _CurrentImageIndex = value
            End Set
        End Property

        Public Property CurrentImage As ImImage
            Get
                Return If(_Images.Count = 0, Nothing, _Images(CurrentImageIndex))
            End Get
            Set(ByVal value As ImImage)
                _Images(CurrentImageIndex) = value
            End Set
        End Property

        Public Function Add(ByVal image As ImImage) As Integer
            _Images.Add(image)
            Return _Images.Count - 1
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal image As ImImage)
            _Images.Insert(index, image)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            _Images.RemoveAt(index)
            If _CurrentImageIndex > index Then _CurrentImageIndex -= 1
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ImImage) Implements IEnumerable(Of ImImage).GetEnumerator
            Return _Images.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If AutoDispose Then _Images.ForEach(Sub(i) i.Dispose())
            _Images.Clear()
        End Sub
    End Class

    ''' <summary>Image analysis. Dark means a luminance under 128.</summary>
    Public NotInheritable Class Analyze

        Private Shared Function Area(ByVal image As ImImage, ByVal rect As Rectangle?) As IEnumerable(Of Integer)
            Dim r As Rectangle = If(rect, New Rectangle(0, 0, image.Width, image.Height))
            r.Intersect(New Rectangle(0, 0, image.Width, image.Height))
            Return Enumerable.Range(r.Y, r.Height).SelectMany(Function(y) Enumerable.Range(y * image.Width + r.X, r.Width))
        End Function

        Public Shared Function GetMonochromeBlackPixelCount(ByVal image As ImImage) As Integer
            Return GetMonochromeBlackPixelCount(image, New Rectangle(0, 0, image.Width, image.Height))
        End Function

        Public Shared Function GetMonochromeBlackPixelCount(ByVal image As ImImage, ByVal rect As Rectangle) As Integer
            Return Area(image, rect).Count(Function(i) image.Data.IsDark(i))
        End Function

        ''' <summary>Counts per channel (0 red, 1 green, 2 blue) and level 0-255.</summary>
        Public Shared Function GetColorHistogram(ByVal image As ImImage, Optional ByVal rect As Rectangle? = Nothing) As Integer(,)
            Dim counts(2, 255) As Integer
            For Each i As Integer In Area(image, rect)
                Dim argb As Integer = image.Data.Argb(i)
                counts(0, (argb >> 16) And 255) += 1
                counts(1, (argb >> 8) And 255) += 1
                counts(2, argb And 255) += 1
            Next
            Return counts
        End Function

        Public Shared Function GetGrayscaleHistogram(ByVal image As ImImage, Optional ByVal rect As Rectangle? = Nothing) As Integer()
            Dim counts(255) As Integer
            For Each i As Integer In Area(image, rect)
                counts(Raster.Luma(image.Data.Argb(i))) += 1
            Next
            Return counts
        End Function

        ''' <summary>True when dark pixels cover more than the coverage share (default half) of the page.</summary>
        Public Shared Function IsTextColorInverted(ByVal image As ImImage, Optional ByVal coverage As Double = 0.5) As Boolean
            Return GetMonochromeBlackPixelCount(image) > coverage * image.Width * image.Height
        End Function

        ''' <summary>True when under 0.1% of the page, borders of a twentieth aside, is dark.</summary>
        Public Shared Function IsBlankPage(ByVal image As ImImage) As Boolean
            Dim inner As New Rectangle(image.Width \ 20, image.Height \ 20, image.Width - image.Width \ 10, image.Height - image.Height \ 10)
            Return GetMonochromeBlackPixelCount(image, inner) < 0.001 * inner.Width * inner.Height
        End Function

        ''' <summary>True when the dark pixels line up in columns more sharply than in rows (text running up or down).</summary>
        Public Shared Function IsTextFlipped(ByVal image As ImImage) As Boolean
            Dim rows(image.Height - 1) As Double, columns(image.Width - 1) As Double
            For i As Integer = 0 To image.Width * image.Height - 1
                If image.Data.IsDark(i) Then rows(i \ image.Width) += 1 : columns(i Mod image.Width) += 1
            Next
            Dim spread = Function(v As Double()) As Double
                             Dim mean As Double = v.Average()
                             Return If(mean = 0, 0, v.Sum(Function(x) (x - mean) ^ 2) / v.Length / (mean * mean))
                         End Function
            Return spread(columns) > spread(rows)
        End Function
    End Class

End Namespace
