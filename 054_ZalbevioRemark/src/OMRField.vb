''' <summary>
''' Describes an optical mark field whose bubbles form a NumRows by NumCols grid, and derives its
''' registration data from detected bubbles. CalculateLayout puts the bubbles into reading order
''' with ReorderBubbles. It then fills Extra with the average bubble size and fill, the first
''' bubble's offset from the field, and the column and row spacing, and IsRegistered tests that
''' Extra has that shape. Register instead walks Fields, Page, Pages and Template, loads the page
''' image under Template.ImageLock and passes the field to Utilities.RegisterOMR. ChoiceCount turns
''' Type and Orientation into the number of distinct choices.
''' </summary>
<System.Serializable()>
Public Class OMRField

    Inherits Field

#Region " Private Variables "

    Private _Type As Template.rooOMRFieldType = Template.rooOMRFieldType.None
    Private _Extra As New Field.FieldExtra

    Private _NumRows As Short
    Private _NumCols As Short
    Private _StartRow As Short
    Private _RowGap As Short
    Private _StartCol As Short
    Private _ColGap As Short

    Private _LinkGroup As Integer
    Private _LinkStart As Boolean

    Private _Pattern As String = String.Empty

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="OMRField"/> class and sets the <see cref="Field.Fields">Fields</see> parent.
    ''' </summary>
    Public Sub New(Parent As Fields)
        Me.Fields = Parent
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="OMRField"/> class.
    ''' </summary>
    Public Sub New()
        ' Only this constructor sets Threshold to 3; the constructor taking a parent leaves
        ' Threshold as Field sets it.
        Me.Threshold = 3
    End Sub

#End Region

#Region " Public Properties "

    Public Property Type() As Template.rooOMRFieldType
        Get
            Return _Type
        End Get
        Set(value As Template.rooOMRFieldType)
            _Type = value
        End Set
    End Property
    Public Property Extra() As Field.FieldExtra
        Get
            Return _Extra
        End Get
        Set(value As Field.FieldExtra)
            _Extra = value
        End Set
    End Property

    Public Property NumRows() As Short
        Get
            Return _NumRows
        End Get
        Set(value As Short)
            _NumRows = value
        End Set
    End Property
    Public Property NumCols() As Short
        Get
            Return _NumCols
        End Get
        Set(value As Short)
            _NumCols = value
        End Set
    End Property
    Public Property StartRow() As Short
        Get
            Return _StartRow
        End Get
        Set(value As Short)
            _StartRow = value
        End Set
    End Property
    Public Property RowGap() As Short
        Get
            Return _RowGap
        End Get
        Set(value As Short)
            _RowGap = value
        End Set
    End Property
    Public Property StartCol() As Short
        Get
            Return _StartCol
        End Get
        Set(value As Short)
            _StartCol = value
        End Set
    End Property
    Public Property ColGap() As Short
        Get
            Return _ColGap
        End Get
        Set(value As Short)
            _ColGap = value
        End Set
    End Property

    Public Property LinkGroup() As Integer
        Get
            Return _LinkGroup
        End Get
        Set(value As Integer)
            _LinkGroup = value
        End Set
    End Property
    Public Property LinkStart() As Boolean
        Get
            Return _LinkStart
        End Get
        Set(value As Boolean)
            _LinkStart = value
        End Set
    End Property

    ''' <summary>
    ''' Total bubbles in the grid: 4 columns by 3 rows gives 12, and CalculateLayout demands exactly
    ''' this many bubbles.
    ''' </summary>
    Public ReadOnly Property NumMarks() As Short
        Get
            Return (_NumCols * _NumRows)
        End Get
    End Property
    Public Property Pattern() As String
        Get
            Return _Pattern
        End Get
        Set(Value As String)
            _Pattern = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    Public Function IsRegistered() As Boolean
        Try
            ' Registered means Extra holds the full NumCols + NumRows + 5 entries written by
            ' CalculateLayout, and entries 1 to 3 (average width, average percent filled and top
            ' offset) are all positive.
            Return (Me.Extra.Count = (_NumCols + _NumRows + 5) AndAlso Me.Extra(1) > 0 AndAlso Me.Extra(2) > 0 AndAlso Me.Extra(3) > 0)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Gets the number of potential choices this field supports. Not actual marks found, not active marks, but total UNIQUE marks to be registered and found.
    ''' </summary>
    ''' <returns>This field's total # of marks.</returns>
    Friend Function ChoiceCount() As Integer
        Try
            ' With 5 columns by 4 rows, a horizontal Mult gives 5, a vertical one gives 4, and Add
            ' or List gives 20. An orientation other than Horizontal or Vertical, or an unlisted
            ' type, ends at Return 0.
            Select Case _Type

                Case Template.rooOMRFieldType.Mult, Template.rooOMRFieldType.Grid, Template.rooOMRFieldType.Rank

                    Select Case Me.Orientation
                        Case Template.rooFieldOrientation.Horizontal
                            Return _NumCols

                        Case Template.rooFieldOrientation.Vertical
                            Return _NumRows

                    End Select

                Case Template.rooOMRFieldType.Add, Template.rooOMRFieldType.List
                    Return (Me.NumMarks)

                Case Template.rooOMRFieldType.Boolean, Template.rooOMRFieldType.Binary
                    Return (2)

            End Select

            Return 0

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function Register() As Integer
        Dim sImageFileName As String = String.Empty
        Dim bImageFileIsTemp As Boolean
        Dim iResult As Integer

        Try

            ' The checks follow the chain Register needs, from field to Fields to Page to Pages to
            ' Template, and stop at the first missing link with its own message.
            If (Me.Fields Is Nothing) Then
                Throw New System.InvalidOperationException(My.Resources.ExceptionFieldMissingFields)
            End If
            If (Me.Fields.Page Is Nothing) Then
                Throw New System.InvalidOperationException(My.Resources.ExceptionFieldMissingPage)
            End If
            If (Me.Fields.Page.Pages Is Nothing) Then
                Throw New System.InvalidOperationException(My.Resources.ExceptionFieldMissingPages)
            End If
            If (Me.Fields.Page.Pages.Template Is Nothing) Then
                Throw New System.InvalidOperationException(My.Resources.ExceptionFieldMissingTemplate)
            End If

            ' When a drop-out colour is set, the page is first converted to black and white. The
            ' returned file name is used only if that file exists, and it is then treated as
            ' temporary.
            If (Me.Fields.Page.DropOutColor <> Template.rooTemplateDropOutColor.None) Then
                sImageFileName = Utilities.ConvertToBW(Me.Fields.Page)
            End If

            ' Loading, registering and unloading all hold Template.ImageLock, so Register calls
            ' sharing that lock run one after another.
            SyncLock Template.ImageLock
                Try
                    If (System.IO.File.Exists(sImageFileName) = False) Then
                        sImageFileName = Me.Fields.Page.ImageFile
                    Else
                        bImageFileIsTemp = True
                    End If

                    If (Utilities.LoadImage(sImageFileName,
                                            CType(Me.Fields.Page.XDPI, Short),
                                            CType(Me.Fields.Page.YDPI, Short),
                                            CType(Me.Fields.Page.ImageWidth, Short),
                                            CType(Me.Fields.Page.ImageHeight, Short))) = True Then
                        ' iResult stays 0 when LoadImage returns False.
                        iResult = Utilities.RegisterOMR(Me, True)
                    End If

                Catch ex As Exception
                    Throw

                Finally
                    ' Runs whether loading failed or RegisterOMR threw, so the image is unloaded
                    ' and any converted temporary file is deleted on every path.
                    Externs.CUnloadImage()
                    If (bImageFileIsTemp = True AndAlso System.IO.File.Exists(sImageFileName) = True) Then
                        System.IO.File.Delete(sImageFileName)
                    End If
                End Try
            End SyncLock

        Catch ex As Exception
            Throw
        End Try

        Return iResult
    End Function

    Public Function CalculateLayout(oBubbles As Bubbles) As Boolean
        Dim dHeight, dWidth, dPercentFilled As Double
        Dim bResult As Boolean

        Try

            ' The bubble count must equal NumMarks and be nonzero; without the zero check, a 0 by
            ' 0 grid with no bubbles would pass and reach the averages below.
            If (oBubbles Is Nothing OrElse oBubbles.Count <> Me.NumMarks OrElse oBubbles.Count = 0) Then
                Throw New System.InvalidOperationException(My.Resources.ExceptionInvalidNumberOfBubbles)
            End If

            ' ReorderBubbles empties oBubbles and refills it with copies in reading order. The
            ' caller's collection therefore changes, and the indexes below run along rows from
            ' left to right.
            If (Me.ReorderBubbles(oBubbles) = False) Then
                Return False
            End If

            Dim oBubble As Bubble

            For Each oBubble In oBubbles
                dHeight += oBubble.Height
                dWidth += oBubble.Width
                dPercentFilled += oBubble.PercentFilled
            Next

            dHeight /= oBubbles.Count
            dWidth /= oBubbles.Count
            dPercentFilled /= oBubbles.Count

            ' An upper bound of NumCols + NumRows + 4 gives NumCols + NumRows + 5 slots. Slots 0
            ' to 4 hold the average height, width and percent filled, then the first bubble's top
            ' and left offsets from the field.
            Dim aExtra(_NumCols + _NumRows + 4) As Short
            Dim sGap As Short
            Dim iIndex1, iIndex2 As Integer

            aExtra(0) = CType(Math.Round(dHeight), Short)
            aExtra(1) = CType(Math.Round(dWidth), Short)
            aExtra(2) = CType(Math.Round(dPercentFilled), Short)
            aExtra(3) = CType(oBubbles.Item(0).Top - Me.Top, Short)
            aExtra(4) = CType(oBubbles.Item(0).Left - Me.Left, Short)

            ' Slot 5 is 0 for the first column, and the following slots hold the left-edge gaps
            ' between neighbouring bubbles of the first row; with 4 columns these are slots 6, 7
            ' and 8.
            aExtra(5) = 0
            For iIndex1 = 1 To _NumCols - 1
                sGap = CType(oBubbles.Item(iIndex1).Left - oBubbles.Item(iIndex1 - 1).Left, Short)
                aExtra(iIndex1 + 5) = sGap
            Next
            ' Slot 5 + NumCols is 0 for the first row. The loop then steps down the first column,
            ' NumCols bubbles per row, storing top-edge gaps: with 4 columns and 3 rows it
            ' compares bubble 4 with 0 and bubble 8 with 4, into slots 10 and 11.
            aExtra(5 + _NumCols) = 0

            iIndex2 = (5 + _NumCols)
            For iIndex1 = _NumCols To (_NumRows * _NumCols) - 1 Step _NumCols
                sGap = CType(oBubbles.Item(iIndex1).Top - oBubbles.Item(iIndex1 - _NumCols).Top, Short)
                iIndex2 += 1
                aExtra(iIndex2) = sGap
            Next

            Me.Extra.Clear()
            Me.Extra.AddRange(aExtra)

            ' Confirms that Extra now has the NumCols + NumRows + 5 shape that IsRegistered
            ' expects.
            bResult = (Me.Extra.Count = 5 + _NumCols + _NumRows)

        Catch ex As Exception
            Throw
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Sorts the bubbles into reading order in place. Each pass finds the topmost remaining bubble
    ''' and treats every bubble whose Top lies above that bubble's Bottom as its row. It takes the
    ''' leftmost bubble of that row, appends a copy to oResult and removes the original. Bubbles A
    ''' (top 10, left 50, bottom 30), B (top 12, left 10) and C (top 40, left 10) come out as B, A,
    ''' C.
    ''' </summary>
    Private Function ReorderBubbles(oBubbles As Bubbles) As Boolean
        Dim iIndex, iBestIndex, iMinTop, iMaxLeft As Integer
        Dim oResult As New Bubbles
        Dim oIndexList As List(Of Integer)

        oIndexList = New List(Of Integer)()
        While (oBubbles.Count > 0)
            iMinTop = -1
            For iIndex = 0 To oBubbles.Count - 1
                ' -1 means nothing is chosen yet, and on equal Tops the earlier index wins.
                ' iMaxLeft below works the same way but keeps the smallest Left.
                If (oBubbles.Item(iIndex).Top < iMinTop OrElse iMinTop = -1) Then
                    iMinTop = oBubbles.Item(iIndex).Top
                    iBestIndex = iIndex
                End If
            Next

            iMinTop = oBubbles.Item(iBestIndex).Bottom
            oIndexList.Clear()
            For iIndex = 0 To oBubbles.Count - 1
                If (oBubbles.Item(iIndex).Top < iMinTop) Then
                    oIndexList.Add(iIndex)
                End If
            Next

            iMaxLeft = -1
            For Each iIndex In oIndexList
                If (oBubbles.Item(iIndex).Left < iMaxLeft OrElse iMaxLeft = -1) Then
                    iMaxLeft = oBubbles.Item(iIndex).Left
                    iBestIndex = iIndex
                End If
            Next

            oResult.Add(oBubbles.Item(iBestIndex).Copy)
            oBubbles.RemoveAt(iBestIndex)
        End While

        oBubbles.AddRange(oResult)

        ' Reports whether the rebuilt collection still has NumMarks bubbles; CalculateLayout
        ' returns False when it does not.
        Return (oBubbles.Count = Me.NumMarks)
    End Function

#End Region

End Class
