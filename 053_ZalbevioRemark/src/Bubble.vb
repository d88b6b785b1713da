''' <summary>
'''     Представляет область заполнения на шаблоне
''' </summary>
Public Class Bubble
#Region "Properties"
    ''' <summary>
    '''     Левая координата в пикселях области заполнения на шаблоне
    ''' </summary>
    ''' <value>
    '''     Левая координата в пикселях области заполнения на шаблоне
    ''' </value>
    ''' <returns>
    '''     Левая координата в пикселях области заполнения на шаблоне
    ''' </returns>
    Public Property Left() As Int16

    ''' <summary>
    '''     Правая координата в пикселях области заполнения на шаблоне
    ''' </summary>
    ''' <value>
    '''     Правая координата в пикселях области заполнения на шаблоне
    ''' </value>
    ''' <returns>
    '''     Правая координата в пикселях области заполнения на шаблоне
    ''' </returns>
    Public Property Right() As Int16

    ''' <summary>
    '''     Верхняя координата в пикселях области заполнения на шаблоне
    ''' </summary>
    ''' <value>
    '''     Верхняя координата в пикселях области заполнения на шаблоне
    ''' </value>
    ''' <returns>
    '''     Верхняя координата в пикселях области заполнения на шаблоне
    ''' </returns>
    Public Property Top() As Int16

    ''' <summary>
    '''     Нижняя координата в пикселях области заполнения на шаблоне
    ''' </summary>
    ''' <value>
    '''     Нижняя координата в пикселях области заполнения на шаблоне
    ''' </value>
    ''' <returns>
    '''     Нижняя координата в пикселях области заполнения на шаблоне
    ''' </returns>
    Public Property Bottom() As Int16

    ''' <summary>
    '''     Возвращает относительный процент заполнения области изображением шаблона
    ''' </summary>
    ''' <value>
    '''     Процент заполнения области
    ''' </value>
    ''' <returns>
    '''     Процент заполнения области
    ''' </returns>
    Public Property PercentFilled() As Int16

    ''' <summary>
    '''     Возвращает ширину области
    ''' </summary>
    Public ReadOnly Property Width() As Int16
        Get
            ' Width is 0 whenever Right is not greater than Left, so an inverted or empty box
            ' never gives a negative size. For example, Left 10 and Right 30 give 20, while
            ' Left 30 and Right 10 give 0.
            Return If(Right > Left, CType(Right - Left, Int16), 0S)
        End Get
    End Property

    ''' <summary>
    '''     Возвращает высоту области
    ''' </summary>
    Public ReadOnly Property Height() As Int16
        Get
            ' Height follows the same rule with Top and Bottom; for example, Top 5 and Bottom
            ' 25 give 20. Nothing checks the order when the values are set.
            Return If(Bottom > Top, CType(Bottom - Top, Int16), 0S)
        End Get
    End Property
#End Region

#Region "Methods: Public"

    ''' <summary>
    '''     Создает и возвращает новый объект Bubble с теми же свойствами
    ''' </summary>
    Public Function Copy() As Bubble
        ' This copies the five stored values; Width and Height are derived from them.
        ' PercentFilled is copied as stored, since nothing here limits it to 0 through 100.
        Return New Bubble() With {
            .Left = Left,
            .Top = Top,
            .Bottom = Bottom,
            .Right = Right,
            .PercentFilled = PercentFilled}
    End Function
#End Region
End Class
