''' <summary>
''' A thin red line that is dragged up and down to choose a MIDI note, which is kept only as the
''' control's Top through GetLineTop and GetMidiNumFromTop. MouseDown records the starting note,
''' MouseMove follows the pointer within the MaxiMidiNum and MiniMidiNum limits, and MouseUp snaps
''' to a 10 px row and raises MidiNumChanged only if the note changed.
''' </summary>
Public Class LineHorizonMove
    Inherits PictureBox

    Public Event MidiNumChanged(ByVal pMidiNum As Integer)
    Private _MouseDownMidiNum As Integer
    Private _LineTop As Integer
    Private _RowHeight As Short                 '行の高さ
    Private _MaxiMidiNum As Integer
    Private _MiniMidiNum As Integer
    Private _MidiNum As Integer

    Public Property MaxiMidiNum() As Integer
        Get
            Return _MaxiMidiNum
        End Get
        Set(ByVal Value As Integer)
            _MaxiMidiNum = Value
        End Set
    End Property
    Public Property MiniMidiNum() As Integer
        Get
            Return _MiniMidiNum
        End Get
        Set(ByVal Value As Integer)
            _MiniMidiNum = Value
        End Set
    End Property
    Public Property MidiNum() As Integer
        Get
            _MidiNum = GetMidiNumFromTop(Me.Top)
            Return _MidiNum
        End Get
        Set(ByVal Value As Integer)
            Me.Top = GetLineTop(Value)
            _MidiNum = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        _RowHeight = 10
        _MaxiMidiNum = 127
        _MiniMidiNum = 13
        ' This value does not place the line: the MidiNum getter recomputes it from Top, and only
        ' the setter moves the line.
        _MidiNum = 72
        Me.Height = 3
        Me.BackColor = Color.Red
        Me.Width = 100
        ' Under Mono a border that uses up the 3 px leaves no client area, and no mouse events come.
        Me.BorderStyle = If(Type.GetType("Mono.Runtime") Is Nothing, BorderStyle.Fixed3D, BorderStyle.None)

    End Sub
    Private Sub LineHorizonMove_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            _MouseDownMidiNum = GetMidiNumFromTop(Me.Top)
            _LineTop = Me.Top
        End If
    End Sub

    Private Sub LineHorizonMove_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.MouseHover
        Me.Cursor = Cursors.SizeNS
    End Sub

    Private Sub LineHorizonMove_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub LineHorizonMove_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Only the left button drags, as in MouseDown.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        'UPした時に位置を補正
        If _LineTop Mod _RowHeight < _RowHeight / 2 Then
            '下へ補正
            _LineTop = Int(_LineTop / _RowHeight) * _RowHeight
        Else
            '上へ補正
            _LineTop = Int(_LineTop / _RowHeight) * _RowHeight + _RowHeight
        End If
        Me.Top = _LineTop

        ' This check runs on release, so the event fires once per drag rather than during it.
        If _MouseDownMidiNum <> Me.MidiNum Then
            RaiseEvent MidiNumChanged(Me.MidiNum)
        End If
    End Sub

    Private Sub LineHorizonMove_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            MoveLine(e.Location)
        End If
    End Sub
    Public Sub MoveLine(ByVal pNowPoint As Point)
        _LineTop = Me.Top
        ' e.Location is relative to the line, so adding its Y puts the line's top at the pointer.
        _LineTop += pNowPoint.Y
        ' Higher notes have smaller tops, so with the defaults note 127 caps the move at Top 50
        ' and note 13 at Top 1190.
        If _LineTop <= Me.GetLineTop(Me.MaxiMidiNum) Then
            _LineTop = Me.GetLineTop(Me.MaxiMidiNum)
        End If
        If _LineTop >= Me.GetLineTop(Me.MiniMidiNum) Then
            _LineTop = Me.GetLineTop(Me.MiniMidiNum)
        End If

        Me.Top = _LineTop
    End Sub

    Public Function GetLineTop(ByVal pMidNum As Integer) As Integer
        ' Note 72 gives -720 + 1310 + 10 = 600, and each note higher lifts the line by 10 px.
        GetLineTop = pMidNum * -10 + 1310 + _RowHeight
    End Function
    Public Function GetMidiNumFromTop(ByVal pTop As Integer) As Integer
        ' Inverse of GetLineTop: Top 600 gives 710 / 10 + 1 = 72, and tops off the grid are
        ' rounded to a whole note.
        GetMidiNumFromTop = (pTop - 1310) * -1 / 10 + 1
    End Function
End Class
