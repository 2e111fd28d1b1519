''' <summary>
''' Describes a scroll with a finer kind than ScrollEventType; the constructor converts that kind to
''' the closest ScrollEventType for the inherited Type and keeps the original in EventCusType.
''' Setting EventCusType later leaves the inherited Type unchanged.
''' </summary>
Public Class ScrollCusEventArgs
    Inherits System.Windows.Forms.ScrollEventArgs

    ''' <summary>
    ''' Set by the constructor; the base Type holds the ScrollEventType of the same meaning.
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

    Public Sub New(ByVal pEventCusType As eEventCusType, ByVal pOldValue As Integer, ByVal pNewValue As Integer, ByVal pScrollOrientation As ScrollOrientation)
        ' The conversion is Shared because it runs inside MyBase.New, before this instance exists.
        MyBase.New(ToScrollEventType(pEventCusType), pOldValue, pNewValue, pScrollOrientation)
        _EventCusType = pEventCusType
    End Sub

    ''' <summary>
    ''' Increments and decrements map one to one, every Last kind maps to Last, every First kind to
    ''' First; for example SliderFirst (9) gives First.
    ''' </summary>
    Private Shared Function ToScrollEventType(ByVal pEventCusType As eEventCusType) As ScrollEventType
        Select Case pEventCusType
            Case eEventCusType.LargeDecrement : Return ScrollEventType.LargeDecrement
            Case eEventCusType.LargeIncrement : Return ScrollEventType.LargeIncrement
            Case eEventCusType.SmallDecrement : Return ScrollEventType.SmallDecrement
            Case eEventCusType.SmallIncrement : Return ScrollEventType.SmallIncrement
            Case eEventCusType.LargeLast, eEventCusType.SmallLast, eEventCusType.SliderLast : Return ScrollEventType.Last
            Case eEventCusType.LargeFirst, eEventCusType.SmallFirst, eEventCusType.SliderFirst : Return ScrollEventType.First
            ' Reached by SliderIncrement, SliderDecrement, SliderDiffZero and any integer outside
            ' the enum's values.
            Case Else : Return ScrollEventType.ThumbTrack
        End Select
    End Function

    ''' <summary>
    ''' These numbers differ from ScrollEventType's, so conversion goes by name, never by casting.
    ''' </summary>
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
