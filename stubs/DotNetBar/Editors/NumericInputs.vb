' Stand-in for DevComponents DotNetBar's Editors.IntegerInput and DoubleInput: plain WinForms
' NumericUpDown boxes holding a whole or a decimal number.
Namespace DevComponents.Editors

    Public Enum eHorizontalAlignment
        Left
        Center
        Right
    End Enum

    Public MustInherit Class NumericInputBase
        Inherits System.Windows.Forms.NumericUpDown

        Public ReadOnly Property BackgroundStyle As New DevComponents.DotNetBar.ElementStyle()
        ''' <summary>
        ''' Only kept: the NumericUpDown base always holds a number, while a DotNetBar input with
        ''' this set can be left empty.
        ''' </summary>
        Public Property AllowEmptyState As Boolean
        Public Property AutoOverwrite As Boolean

        ''' <summary>
        ''' Only kept: the NumericUpDown base always shows its spin buttons, whereas in DotNetBar
        ''' setting this to False hides them.
        ''' </summary>
        Public Property ShowUpDown As Boolean = True

        Public Property InputHorizontalAlignment As eHorizontalAlignment
            Get
                Return CType(TextAlign, eHorizontalAlignment)
            End Get
            Set(ByVal value As eHorizontalAlignment)
                TextAlign = CType(value, HorizontalAlignment)
            End Set
        End Property
    End Class

    Public Class IntegerInput
        Inherits NumericInputBase

        Public Sub New()
            Minimum = Integer.MinValue
            Maximum = Integer.MaxValue
        End Sub

        Public Shadows Property Value As Integer
            Get
                Return CInt(MyBase.Value)
            End Get
            Set(ByVal value As Integer)
                MyBase.Value = Math.Min(Math.Max(value, Minimum), Maximum)
            End Set
        End Property

        Public Property MinValue As Integer
            Get
                Return CInt(Minimum)
            End Get
            Set(ByVal value As Integer)
                Minimum = value
            End Set
        End Property

        Public Property MaxValue As Integer
            Get
                Return CInt(Maximum)
            End Get
            Set(ByVal value As Integer)
                Maximum = value
            End Set
        End Property
    End Class

    Public Class DoubleInput
        Inherits NumericInputBase

        Public Sub New()
            DecimalPlaces = 2
            Minimum = Decimal.MinValue
            Maximum = Decimal.MaxValue
        End Sub

        Public Shadows Property Value As Double
            Get
                Return CDbl(MyBase.Value)
            End Get
            Set(ByVal value As Double)
                MyBase.Value = Math.Min(Math.Max(CDec(value), Minimum), Maximum)
            End Set
        End Property

        Public Property MinValue As Double
            Get
                Return CDbl(Minimum)
            End Get
            Set(ByVal value As Double)
                Minimum = CDec(value)
            End Set
        End Property

        Public Property MaxValue As Double
            Get
                Return CDbl(Maximum)
            End Get
            Set(ByVal value As Double)
                Maximum = CDec(value)
            End Set
        End Property

        Public Shadows Property Increment As Double
            Get
                Return CDbl(MyBase.Increment)
            End Get
            Set(ByVal value As Double)
                MyBase.Increment = CDec(value)
            End Set
        End Property

        ''' <summary>A .NET number format such as "0.00"; its decimal places are shown.</summary>
        Public Property DisplayFormat As String
            Get
                Return m_Format
            End Get
            Set(ByVal value As String)
                m_Format = value
                Dim dot As Integer = If(value, "").IndexOf("."c)
                DecimalPlaces = If(dot < 0, 0, value.Length - dot - 1)
            End Set
        End Property
        Private m_Format As String = ""
    End Class

End Namespace
