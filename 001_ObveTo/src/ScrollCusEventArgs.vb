Public Class ScrollCusEventArgs
    Inherits System.Windows.Forms.ScrollEventArgs

    ''' <summary>
    ''' No constructor here sets this, so it reads LargeDecrement until assigned; the base Type is
    ''' kept separately.
    ''' </summary>
    Private _EventCusType As eEventCusType
    Public Property EventCusType() As eEventCusType
        Get
            Return _EventCusType
        End Get
        Set(ByVal value As eEventCusType)
            _EventCusType = value
        End Set
    End Property

    Enum eEventCusType
        LargeDecrement = 0
        LargeIncrement = 1
        SmallDecrement = 2
        SmallIncrement = 3
        LargeLast = 4
        LargeFirst = 5
        SmallLast = 6
        SmallFirst = 7
        SliderLast = 8
        SliderFirst = 9
        SliderIncrement = 10
        SliderDecrement = 11
        SliderDiffZero = 12
    End Enum

End Class
