' Shows a piano-roll grid of MIDI notes in a user control and scrolls it in step with playback.
' The Load handler reads the part list from ListPart.obj. CreateNote(Load) places one
' PictureBoxMidi per part and adds two draggable boundary lines and the time cursor. It then lays
' out panels and scroll ranges and centres the view on the first note. Scrolling moves picGrid,
' picGridHead and picPiano to negative offsets inside their panels, and the scroll bar value
' mirrors that offset. During playback a thread-pool timer advances _LineLeft and marshals each
' step through Invoke to DemandExec, which moves the cursor and pages the view; ScrollStop ends
' it.
Imports System.Windows.Forms
Imports JalvaNex
Imports Microsoft.VisualBasic
Imports System.Threading
Imports JalvaNex.Serial

Public Class MidiGridControl

    ''' <summary>
    ''' Raised after the upper boundary line reports a new note number, which is stored in
    ''' MaxiMidiNum first.
    ''' </summary>
    Public Event MaxMidiNumChanged(ByVal pMidiNum As Integer)
    ''' <summary>
    ''' Raised after the lower boundary line reports a new note number, which is stored in
    ''' MiniMidiNum first.
    ''' </summary>
    Public Event MiniMidiNumChanged(ByVal pMidiNum As Integer)
    ''' <summary>
    ''' Raised from a header click only while playing, carrying the clicked position converted to
    ''' ticks.
    ''' </summary>
    Public Event CurrentLineChanged(ByVal pCurrentTick As Integer)

#Region " 宣言 "


    ''' <summary>
    ''' Panel and scroll-range sizes from the previous layout, -1 until CreateNote(Load) records
    ''' them; ReSizeControl compares against them to rescale scroll values proportionally.
    ''' </summary>
    Private _Panel2_Width_Bef As Integer = -1
    Private _Panel2_Height_Bef As Integer = -1
    Private _HScroll_Maxi_Bef As Integer = -1   'HScrollの最大値
    Private _VScroll_Maxi_Bef As Integer = -1   'VScrollの最大値
    ''' <summary>
    ''' Set once CreateNote(Load) has built the notes; until then ReSizeControl only lays out and
    ''' skips rescaling scroll values.
    ''' </summary>
    Private _Loaded As Boolean = False
    ''' <summary>
    ''' One note row in pixels; it must match the step of 10 per note in GetNoteTop.
    ''' </summary>
    Private _RowHeight As Short = 10
    ''' <summary>
    ''' Width of one grid column; 24 at zoom 1 equals GetNotePixel(480), and four columns make one
    ''' bar in the header and body drawing.
    ''' </summary>
    Private _N4Pixel As Short = 24
    Private _GridWidth As Integer = 0
    Private _16BSec As Double
    ''' <summary>
    ''' Created by ScrollPlaying and disposed by ScrollStop or Close; its callback runs on a
    ''' thread-pool thread, not the UI thread.
    ''' </summary>
    Private _TimerPlayScroll As Threading.Timer
    ''' <summary>
    ''' Timer period in milliseconds for one 120-tick step.
    ''' </summary>
    Private _TimerInterval As Integer
    ''' <summary>
    ''' Replaced in CreateNote; assigning a WithEvents field moves the MidiNumChanged handler to the
    ''' new instance.
    ''' </summary>
    Private WithEvents _UpLine As New LineHorizonMove
    Private WithEvents _DnLine As New LineHorizonMove
    ''' <summary>
    ''' Pixels the cursor advances per timer tick, GetNotePixel(120): 6 at zoom 1, 1.5 at zoom 0.25.
    ''' </summary>
    Private _PixelInterval As Double
    Private _BmpGrid As Bitmap
    Private _BmpHead As Bitmap
    Private _ZoomPer As Single = 1     '1/4=1/4拍換算(16分音符)、1/1=1/16拍換算(4分音符)
    ''' <summary>
    ''' Zoom in effect before the latest Zoom call; the ratio _ZoomPer / _ZoomPer_Bef rescales
    ''' existing note and strip positions.
    ''' </summary>
    Private _ZoomPer_Bef As Single = 1     '1/4=1/4拍換算(16分音符)、1/1=1/16拍換算(4分音符)
    Private _PartListCollection As ListPartCollection.CollectionClass.ListPartCollection
    ''' <summary>
    ''' Points at DemandExec after Load, so the timer thread can reach UI controls through Invoke.
    ''' </summary>
    Private _SetLineLeft As SetLineLeft
    Private _Playing As Boolean = False
    ''' <summary>
    ''' Counts timer ticks since ScrollPlaying; its parity picks a 1- or 2-pixel step at zoom 0.25.
    ''' </summary>
    Private _PlayCounter As Long = 0
    ''' <summary>
    ''' Cursor position kept by the timer thread. Left is Integer, so a fractional step would be
    ''' rounded; Zoom records the zoom at which Left was set.
    ''' </summary>
    Private _LineLeft As LineLeft
    ''' <summary>
    ''' Read by ScrollPlaying as 60 / Tempo seconds per 480 ticks.
    ''' </summary>
    Private _Tempo As Short = 100
    Private _CurrentTick As Double
    ''' <summary>
    ''' Threshold compared with each note's evpa in CheckEvpa.
    ''' </summary>
    Private _PowerLimit As Double = 200
    ''' <summary>
    ''' Starting note of the upper boundary line, later updated from its MidiNumChanged event.
    ''' </summary>
    Private _MaxiMidiNum As Integer = 127
    Private _MiniMidiNum As Integer = 13

    Public Property Tempo() As Short
        Get
            Return Me._Tempo
        End Get
        Set(ByVal pTempo As Short)
            Me._Tempo = pTempo
        End Set
    End Property

    Public Property CurrentTick() As Double
        Get
            Return Me._CurrentTick
        End Get
        Set(ByVal value As Double)
            Me._CurrentTick = value
        End Set
    End Property

    Public Property PowerLimit() As Double
        Get
            Return Me._PowerLimit
        End Get
        Set(ByVal value As Double)
            Me._PowerLimit = value
        End Set
    End Property

    Public Property MaxiMidiNum() As Integer
        Get
            Return Me._MaxiMidiNum
        End Get
        Set(ByVal value As Integer)
            Me._MaxiMidiNum = value
        End Set
    End Property

    Public Property MiniMidiNum() As Integer
        Get
            Return Me._MiniMidiNum
        End Get
        Set(ByVal value As Integer)
            Me._MiniMidiNum = value
        End Set
    End Property

#End Region

#Region " Initialize "

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Converts a bar movement into a pixel shift of the grid: a rising value gives a negative
    ''' diff, which moves the grid left.
    ''' </summary>
    Private Sub HScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll

        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then

            ' Mono's bars give OldValue -1; the old value is then where the grid stands.
            Dim iDiff As Integer = If(e.OldValue < 0, -Me.picGrid.Left, e.OldValue) - e.NewValue

            ' An arrow click that leaves the value unchanged still moves by one SmallChange, and
            ' the bound checks in ScrollHScroll then clamp the grid to its edge. A finished drag
            ' with no change does nothing.
            If e.Type = ScrollEventType.EndScroll AndAlso iDiff = 0 Then
                Exit Sub
            ElseIf e.Type = ScrollEventType.SmallIncrement AndAlso iDiff = 0 Then
                iDiff = Me.HScrollBar1.SmallChange * -1
            ElseIf e.Type = ScrollEventType.SmallDecrement AndAlso iDiff = 0 Then
                iDiff = Me.HScrollBar1.SmallChange
            End If

            ' The bar has already moved itself, so only the controls are shifted (pSetValue
            ' False).
            Me.ScrollHScroll(iDiff, False)

        End If

    End Sub

    ''' <summary>
    ''' Same conversion as the horizontal handler, applied to picGrid.Top and the piano keys.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll

        ' Mono's bars report HorizontalScroll for both, so the bar itself is checked.
        If sender Is Me.VScrollBar1 Then

            Dim iDiff As Integer = If(e.OldValue < 0, -Me.picGrid.Top, e.OldValue) - e.NewValue

            If e.Type = ScrollEventType.EndScroll AndAlso iDiff = 0 Then
                Exit Sub
            ElseIf e.Type = ScrollEventType.SmallIncrement AndAlso iDiff = 0 Then
                iDiff = Me.VScrollBar1.SmallChange * -1
            ElseIf e.Type = ScrollEventType.SmallDecrement AndAlso iDiff = 0 Then
                iDiff = Me.VScrollBar1.SmallChange
            End If

            Me.ScrollVScroll(iDiff, False)

        End If

    End Sub

    ''' <summary>
    ''' Each wheel event scrolls exactly one LargeChange whatever the Delta size; wheel down gives a
    ''' negative diff, moving the grid up. The bar value is updated here too, since the bar raised
    ''' no event.
    ''' </summary>
    Private Sub Panel2_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel2.MouseWheel

        Dim iAdd As Short = Me.VScrollBar1.LargeChange

        If e.Delta < 0 Then

            iAdd = iAdd * -1

        End If

        Me.ScrollVScroll(iAdd, True)

    End Sub

    ''' <summary>
    ''' Moves picGrid and picPiano together by pDiff pixels, positive meaning toward the top. Both
    ''' the pixel offset and the bar value are checked, and either can force a clamp. Example: grid
    ''' 1300 high, panel 400, Top -850, diff -100 gives -950. Its absolute value 950 is at least
    ''' 900, so Top is clamped to -900.
    ''' </summary>
    Private Sub ScrollVScroll(ByVal pDiff As Integer, Optional ByVal pSetValue As Boolean = False)

        Dim iDiff As Integer = pDiff
        Dim bIsMaxi As Boolean = False
        Dim bIsMini As Boolean = False

        If iDiff > 0 Then

            'Maxi（上）は最大
            Dim iChkTop As Integer = Me.picGrid.Top
            iChkTop += iDiff

            If iChkTop >= 0 Then
                bIsMaxi = True
            End If

        End If
        If iDiff < 0 Then

            Dim iChkTop As Integer = Me.picGrid.Top
            iChkTop += iDiff

            If Math.Abs(iChkTop) >= Me.picGrid.Height - Me.Panel2.Height Then
                bIsMini = True
            End If

        End If

        Dim iVScrollValue As Integer = Me.VScrollBar1.Value
        iVScrollValue -= iDiff

        ' Value equals the negated grid offset, so a value past Maximum - LargeChange means the
        ' bottom edge and at or below Minimum means the top edge.
        If iVScrollValue >= Me.VScrollBar1.Maximum - Me.VScrollBar1.LargeChange Then
            bIsMini = True
        ElseIf iVScrollValue <= Me.VScrollBar1.Minimum Then
            bIsMaxi = True
        End If

        ' At the top edge the grid is pinned to 0; at the bottom it is pinned so its lower edge
        ' meets the panel's; otherwise it moves freely.
        If bIsMaxi = True Then
            If pSetValue = True Then
                Me.VScrollBar1.Value = Me.VScrollBar1.Minimum
            End If
            Me.picGrid.Top = 0
            Me.picPiano.Top = 0
        ElseIf bIsMini = True Then
            If pSetValue = True Then
                Me.VScrollBar1.Value = Me.VScrollBar1.Maximum - Me.VScrollBar1.LargeChange
            End If
            Me.picGrid.Top = (Me.picGrid.Height - Me.Panel2.Height) * -1
            Me.picPiano.Top = Me.picGrid.Top
        Else
            If pSetValue = True Then
                Me.VScrollBar1.Value -= iDiff
            End If
            Me.picGrid.Top += iDiff
            Me.picPiano.Top += iDiff
        End If

    End Sub

    ''' <summary>
    ''' Horizontal counterpart of ScrollVScroll for picGrid and picGridHead. It hides both time
    ''' lines during the move, then refreshes the visible notes.
    ''' </summary>
    Private Sub ScrollHScroll(ByVal pDiff As Integer, Optional ByVal pSetValue As Boolean = False)

        Me.LineTimeHead.Visible = False
        Me.LineTimeBody.Visible = False

        Dim iDiff As Integer = pDiff
        Dim bIsMaxi As Boolean = False
        Dim bIsMini As Boolean = False

        If iDiff > 0 Then

            'Maxi（左）は最大
            Dim iChkLeft As Integer = Me.picGrid.Left
            iChkLeft += iDiff

            If iChkLeft >= 0 Then
                bIsMaxi = True
            End If

        End If

        If iDiff < 0 Then

            'Mini（右）は最小
            Dim iChkLeft As Integer = Me.picGrid.Left
            iChkLeft += iDiff

            If Math.Abs(iChkLeft) >= Me.picGrid.Width - Me.Panel2.Width Then
                bIsMini = True
            End If

        End If

        Dim iHScrollValue As Integer = Me.HScrollBar1.Value
        iHScrollValue -= iDiff

        If iHScrollValue >= Me.HScrollBar1.Maximum - Me.HScrollBar1.LargeChange Then
            bIsMini = True
        ElseIf iHScrollValue <= Me.HScrollBar1.Minimum Then
            bIsMaxi = True
        End If

        If bIsMaxi = True Then
            If pSetValue = True Then
                Me.HScrollBar1.Value = Me.HScrollBar1.Minimum
            End If
            Me.picGrid.Left = 0
            Me.picGridHead.Left = 0
        ElseIf bIsMini = True Then
            If pSetValue = True Then
                Me.HScrollBar1.Value = Me.HScrollBar1.Maximum - Me.HScrollBar1.LargeChange
            End If
            Me.picGrid.Left = (Me.picGrid.Width - Me.Panel2.Width) * -1
            Me.picGridHead.Left = Me.picGrid.Left
        Else
            If pSetValue = True Then
                Me.HScrollBar1.Value -= iDiff
            End If
            Me.picGrid.Left += iDiff
            Me.picGridHead.Left += iDiff
        End If
        Me.LineTimeHead.Visible = True
        Me.LineTimeBody.Visible = True

        Me.RefreshNoteControl()

    End Sub

    ''' <summary>
    ''' Repaints only notes whose Left lies inside the visible window, from the scrolled-off width
    ''' to that width plus Panel2.Width.
    ''' </summary>
    Public Sub RefreshNoteControl()

        Dim oEnm As IEnumerator = Me.picGrid.Controls.GetEnumerator
        Do While oEnm.MoveNext
            If TypeOf oEnm.Current Is PictureBoxMidi Then

                Dim oMidiNote As PictureBoxMidi = oEnm.Current
                Dim iOldValue As Integer = Math.Abs(Me.picGrid.Left)
                If oMidiNote.Left >= iOldValue AndAlso oMidiNote.Left <= iOldValue + Me.Panel2.Width Then
                    oMidiNote.Refresh()
                End If

                ' This early exit is correct only while notes appear in Controls in ascending Left
                ' order; CreateNote adds them in part-list order.
                If oMidiNote.Left > iOldValue + Me.Panel2.Width Then
                    Exit Do
                End If

            End If
        Loop

    End Sub

    ''' <summary>
    ''' Used by ScrollPaging after it has set the bar value. Both strips and both time lines shift
    ''' by old minus new with no clamping here.
    ''' </summary>
    Private Sub ScrollHScroll(ByVal pOldValue As Integer, ByVal pNewValue As Integer)

        Me.LineTimeHead.Visible = False
        Me.LineTimeBody.Visible = False
        Me.picGridHead.Left += (pOldValue - pNewValue)
        Me.picGrid.Left += (pOldValue - pNewValue)
        Me.LineTimeHead.Left += (pOldValue - pNewValue)
        Me.LineTimeBody.Left += (pOldValue - pNewValue)
        Me.LineTimeHead.Visible = True
        Me.LineTimeBody.Visible = True

    End Sub

    Private Sub picGrid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picGrid.Click

        Me.picGrid.Select()

    End Sub

    ''' <summary>
    ''' Every later method reads _PartListCollection, so this handler must run before CreateNote or
    ''' ScrollInit.
    ''' </summary>
    Private Sub MidiGridControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'パートリストコレクションを取得
        Me._PartListCollection = New ListPartCollection.CollectionClass.ListPartCollection

        'Serializeクラスのインスタンスを作成
        Dim oSerializer As New Serialize()

        ' The deserialized collection replaces the empty one created above.
        Me._PartListCollection = oSerializer.DeSerialize(Of ListPartCollection.CollectionClass.ListPartCollection)( _
            Application.StartupPath & "\ListPart.obj")

        Me.LineTimeHead.Visible = False
        Me.LineTimeBody.Visible = False
        Me.LineTimeHead.Left = 0
        Me.LineTimeBody.Left = 0


        ' Must be set before playback, because the timer tick invokes this delegate.
        Me._SetLineLeft = AddressOf Me.DemandExec

    End Sub

    ''' <summary>
    ''' Centres the first part's note vertically and places its start one sixth of the panel from
    ''' the left. Example: note 60 has top 711; with a 400-pixel panel the target value is 511. A
    ''' start at 240 pixels in a 600-pixel panel gives a target of 140, and a negative target is
    ''' raised to 0.
    ''' </summary>
    Public Sub ScrollInit()

        Dim iTop As Integer = Me.GetNoteTop(Me._PartListCollection.Item(0).noteNum)
        Dim iTarget As Integer = CType(iTop - (Me.Panel2.Height / 2), Integer)
        Dim iOldValue As Integer = Me.VScrollBar1.Value
        Dim iDiff As Integer = iOldValue - iTarget
        Me.ScrollVScroll(iDiff, True)

        iTop = Me.GetNotePixel(Me._PartListCollection.Item(0).PartPosTick + Me._PartListCollection.Item(0).posTick)
        iTarget = CType(iTop - (Me.Panel2.Width / 6), Integer)
        If iTarget <= 0 Then : iTarget = 0 : End If
        iOldValue = Me.HScrollBar1.Value
        iDiff = iOldValue - iTarget
        ' The bar is set directly, so ScrollHScroll only shifts the controls by the difference.
        Me.HScrollBar1.Value = iTarget
        Me.ScrollHScroll(iDiff, False)

    End Sub

    Private Sub Viewer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        'リサイズ発生
        Me.ReSizeControl(eCallState.System)

    End Sub

    ''' <summary>
    ''' Lays out the panels and scroll bars from the control size, then derives scroll ranges from
    ''' how far the grid exceeds the panel. The 12-pixel terms are fixed margins. pCallState is not
    ''' read.
    ''' </summary>
    Public Sub ReSizeControl(ByVal pCallState As eCallState)

        Me.Panel1.Top = Me.Panel3.Height
        Me.Panel1.Left = 0
        Me.Panel1.Height = Me.Height - Me.picPianoHead.Height - Me.HScrollBar1.Height - 12

        Me.Panel2.Top = Me.Panel1.Top
        Me.Panel2.Left = Me.Panel1.Width
        Me.Panel2.Height = Me.Panel1.Height
        Me.Panel2.Width = Me.Width - Me.VScrollBar1.Width - Me.Panel1.Width - 12

        Me.picPianoHead.Left = 0
        Me.picPianoHead.Top = 0
        Me.Panel3.Left = Me.picPianoHead.Width
        Me.Panel3.Top = 0
        Me.Panel3.Width = Me.Panel2.Width
        Me.LineTimeHead.Top = 0
        Me.LineTimeHead.Height = Me.picGridHead.Height
        Me.LineTimeBody.Top = 0
        Me.LineTimeBody.Height = Me.picGrid.Height

        Me.VScrollBar1.Left = Me.Panel1.Width + Me.Panel2.Width + 0
        Me.VScrollBar1.Height = Me.Panel1.Height + Me.picGridHead.Height

        Me.HScrollBar1.Top = Me.picGridHead.Height + Me.Panel1.Height
        Me.HScrollBar1.Width = Me.Panel1.Width + Me.Panel2.Width

        ' Example: grid 1300 high, panel 400, gives a range of 900, LargeChange 90, SmallChange 18
        ' and Maximum 990. The furthest value a user can reach is about Maximum - LargeChange + 1,
        ' near the range itself. A grid shorter than the panel would make LargeChange negative,
        ' which the scroll bar rejects.
        Dim iMaxi As Integer = Me.picGrid.Height - Me.Panel2.Height
        Me.VScrollBar1.LargeChange = iMaxi / 10
        Me.VScrollBar1.SmallChange = iMaxi / 50
        Me.VScrollBar1.Maximum = iMaxi + Me.VScrollBar1.LargeChange

        iMaxi = Me.picGrid.Width - Me.Panel2.Width
        Me.HScrollBar1.LargeChange = iMaxi / 10
        Me.HScrollBar1.SmallChange = iMaxi / 100
        Me.HScrollBar1.Maximum = iMaxi + Me.HScrollBar1.LargeChange

        If Me._Loaded = True Then

            ' When the panel grows and empty space would show below the grid, the grid scrolls
            ' down by that gap. Otherwise the value keeps its relative position; for example, 450
            ' of an old range of 900 becomes 400 of a new range of 800.
            If Me._Panel2_Height_Bef < Me.Panel2.Height Then

                Dim iCurHeight As Integer = Me.picGrid.Height - Math.Abs(Me.picGrid.Top)
                If iCurHeight < Me.Panel2.Height Then
                    Dim iDiff As Integer = Me.Panel2.Height - iCurHeight
                    Me.ScrollVScroll(iDiff, True)
                Else
                    Me.VScrollBar1.Value = (Me.VScrollBar1.Maximum - Me.VScrollBar1.LargeChange) * (Me.VScrollBar1.Value / Me._VScroll_Maxi_Bef)    '相対的に値を調整
                End If

            ElseIf Me._Panel2_Height_Bef > Me.Panel2.Height Then

                Me.VScrollBar1.Value = (Me.VScrollBar1.Maximum - Me.VScrollBar1.LargeChange) * (Me.VScrollBar1.Value / Me._VScroll_Maxi_Bef)

            End If
            ' Records the sizes that the next resize compares against.
            Me._Panel2_Height_Bef = Me.Panel2.Height
            Me._VScroll_Maxi_Bef = Me.VScrollBar1.Maximum - Me.VScrollBar1.LargeChange

        End If

        If Me._Loaded = True Then

            If Me._Panel2_Width_Bef < Me.Panel2.Width Then

                Dim iCurWidth As Integer = Me.picGrid.Width - Math.Abs(Me.picGrid.Left)
                If iCurWidth < Me.Panel2.Width Then
                    Dim iDiff As Integer = Me.Panel2.Width - iCurWidth
                    Me.ScrollHScroll(iDiff, True)
                Else
                    Me.HScrollBar1.Value = (Me.HScrollBar1.Maximum - Me.HScrollBar1.LargeChange) * (Me.HScrollBar1.Value / Me._HScroll_Maxi_Bef)    '相対的に値を調整
                End If

            ElseIf Me._Panel2_Width_Bef > Me.Panel2.Width Then

                Me.HScrollBar1.Value = (Me.HScrollBar1.Maximum - Me.HScrollBar1.LargeChange) * (Me.HScrollBar1.Value / Me._HScroll_Maxi_Bef)

            End If
            Me._Panel2_Width_Bef = Me.Panel2.Width
            Me._HScroll_Maxi_Bef = Me.HScrollBar1.Maximum - Me.HScrollBar1.LargeChange

        End If

        ' Boundary lines span the whole grid width, which CreateNote may have changed.
        Dim oEnmTemp As IEnumerator = Me.picGrid.Controls.GetEnumerator
        Do While oEnmTemp.MoveNext
            If TypeOf oEnmTemp.Current Is LineHorizonMove Then
                Dim oLineHorizon As LineHorizonMove = oEnmTemp.Current
                oLineHorizon.Width = Me.picGrid.Width    'Lineの更新
            End If
        Loop

    End Sub

    ''' <summary>
    ''' _N4Pixel is stored as Short, so 24 × pZoomPer is rounded; at 0.25 it is 6 pixels per quarter
    ''' and 24 per bar. _ZoomPer_Bef is updated only after CreateNote has used the old value for
    ''' rescaling.
    ''' </summary>
    Public Sub Zoom(ByVal pZoomPer As Single)

        Me._ZoomPer = pZoomPer
        Me._N4Pixel = 24 * Me._ZoomPer

        Me.CreateNote(eCallState.Zoom)
        Me._ZoomPer_Bef = Me._ZoomPer

    End Sub

    ''' <summary>
    ''' Draws only a grey frame around the piano header box.
    ''' </summary>
    Private Sub CreateImagePianoHead(ByVal pGraphics As Graphics)

        pGraphics.DrawLine(Pens.DarkGray, 0, 0, Me.picPianoHead.Width, 0)                                    '上
        pGraphics.DrawLine(Pens.DarkGray, 0, Me.picPianoHead.Height, Me.picPianoHead.Width, Me.picPianoHead.Height)     '下

        pGraphics.DrawLine(Pens.DarkGray, 0, 0, 0, Me.picPianoHead.Height)                                     '左
        pGraphics.DrawLine(Pens.DarkGray, Me.picPianoHead.Width - 1, 0, Me.picPianoHead.Width - 1, Me.picPianoHead.Height)    '右

    End Sub

    ''' <summary>
    ''' Draws a bar boundary every four columns and numbers bars from 1 at x = 0.
    ''' </summary>
    Private Sub CreateImageGridHead(ByVal pGraphics As Graphics)

        '上の線を敷く
        pGraphics.DrawLine(Pens.DarkGray, 0, 0, Me.picGridHead.Width, 0)

        Dim iCount As Integer = 1

        For i As Integer = 0 To Me.picGridHead.Width - 1 Step Me._N4Pixel * 4

            '縦線を敷く
            pGraphics.DrawLine(Pens.DarkGray, i, 0, i, Me.picGridHead.Height)

            '小節数を敷く
            pGraphics.DrawString(iCount, New Font("MS UI Gothic", 9, FontStyle.Regular), Brushes.Black, i + 2, 2)
            iCount += 1

        Next

        '下の線を敷く
        pGraphics.DrawLine(Pens.DarkGray, 0, Me.picGridHead.Height, Me.picGridHead.Width, Me.picGridHead.Height)

    End Sub

    ''' <summary>
    ''' Paints the grid background on each paint of picGrid. Drawing uses the current _RowHeight and
    ''' _N4Pixel, so a Refresh after Zoom redraws at the new scale.
    ''' </summary>
    Private Sub CreateImageGridBody(ByVal pGraphics As Graphics)

        'ピアノロールの白黒背景色を作成
        Dim iCount As Short = 0

        For i As Integer = 0 To Me.picGrid.Height - 1 Step Me._RowHeight

            ' The oversized height is covered by the next row's fill, so each visible band is one
            ' row tall.
            Dim oRectF As RectangleF = New RectangleF(0, i + 1, Me.picGrid.Width, i + 15)    'Rectangleオブジェクトを作成

            ' Row k holds note 131 − k, because GetNoteTop puts note n at y = 1311 − 10n. Tinted
            ' counters 1, 3, 5, 8 and 10 therefore fall on notes with n Mod 12 of 10, 8, 6, 3 and
            ' 1, the black keys.
            Select Case iCount
                Case 1, 3, 5, 8, 10
                    Dim oBackBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(Color.FromArgb(232, 245, 255))
                    pGraphics.FillRectangle(oBackBrush, oRectF)                              'Grid座標に色を塗る
                Case Else
                    pGraphics.FillRectangle(Brushes.White, oRectF)                            'Grid座標に色を塗る
            End Select

            If iCount = 11 Then
                iCount = 0
            Else
                iCount += 1
            End If

        Next

        '横線を敷く
        For i As Integer = 0 To Me.picPiano.Height - 1 Step Me._RowHeight

            pGraphics.DrawLine(Pens.LightGray, 0, i, Me.picGrid.Width, i)

            '↓下の線を敷く
            If i Mod (Me._RowHeight * 12) = 0 Then
                pGraphics.DrawLine(Pens.Black, 0, i, Me.picGrid.Width, i)
            End If

        Next

        '縦線を敷く
        For i As Integer = 0 To Me.picGrid.Width - 1 Step Me._N4Pixel

            pGraphics.DrawLine(Pens.LightGray, i, 0, i, Me.picGrid.Height)

            '↓小節毎の縦線を敷く
            If i Mod (Me._N4Pixel * 4) = 0 Then
                pGraphics.DrawLine(Pens.DarkGray, i, 0, i, Me.picGrid.Height)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns False with a message when no parts were loaded. Load builds every control from
    ''' scratch, and Zoom rescales the existing note boxes by the zoom ratio instead of rebuilding
    ''' them.
    ''' </summary>
    Public Function CreateNote(ByVal pCallState As eCallState) As Boolean

        If Me.DesignMode = True Then Exit Function

        If Me._PartListCollection.Count = 0 Then
            MsgBox("音符を取得できませんでした。", MsgBoxStyle.Critical)
            Return False
        End If

        'パートを配置

        Dim iFinalRecord As Integer = Me._PartListCollection.Count - 1

        'GridWidthを取得
        Me._GridWidth = Me._PartListCollection.Item(iFinalRecord).PartPosTick + Me._PartListCollection.Item(iFinalRecord).posTick + _
            Me._PartListCollection.Item(iFinalRecord).durTick + 46080
        Me._GridWidth = Me.GetNotePixel(Me._GridWidth)

        Dim iPicGridWidth As Integer = Me._GridWidth
        ' Minimum width is the screen working width rounded down to whole bars: 1366 / 96 gives 14
        ' bars, 1344 pixels.
        Dim iMinWidth As Integer = Int(My.Computer.Screen.WorkingArea.Width / (Me._N4Pixel * 4)) * (Me._N4Pixel * 4)
        If iPicGridWidth < iMinWidth Then : iPicGridWidth = iMinWidth : End If '画面横サイズ以下の時は、採寸を画面横サイズに合わせる

        Me.picGridHead.Width = iPicGridWidth
        Me.picGrid.Width = iPicGridWidth
        Me.picGrid.Height = Me.picPiano.Height

        If pCallState = eCallState.Load Then

            '各項目のヘッダ、フッダ項目を作成する
            Dim oPictureBoxMidis(Me._PartListCollection.Count) As PictureBoxMidi

            ' Clears old notes, lines and cursor before rebuilding, so repeated loads do not stack
            ' controls.
            Me.picGrid.Controls.Clear()

            For i As Short = 0 To Me._PartListCollection.Count - 1

                Dim oListPart As ListPartCollection.CollectionClass.ListPart = Me._PartListCollection.Item(i)

                oPictureBoxMidis(i) = New PictureBoxMidi
                With oPictureBoxMidis(i)
                    ' A note's box sits at its row, starts at the part offset plus the note
                    ' offset, and is one pixel shorter than the row.
                    .Top = Me.GetNoteTop(oListPart.noteNum)
                    .Left = Me.GetNotePixel(oListPart.PartPosTick + oListPart.posTick)
                    .Width = Me.GetNotePixel(oListPart.durTick)
                    .BackColor = Color.FromArgb(128, 128, 255)
                    .BorderStyle = BorderStyle.FixedSingle
                    .Height = 9
                    .evpa = oListPart.evpa
                    .NoteNum = oListPart.noteNum
                End With
                Me.picGrid.Controls.Add(oPictureBoxMidis(i))

            Next

            ' The cursor lines become children of the scrolled strips, so they move with the grid.
            Me.picGridHead.Controls.Add(Me.LineTimeHead)
            Me.picGrid.Controls.Add(Me.LineTimeBody)

            ' The upper line may range over notes 60 to 127 and the lower over 26 to 58.
            Me._UpLine = New LineHorizonMove
            With Me._UpLine
                .Parent = Me.picGrid
                .Width = Me.picGrid.Width
                .MidiNum = Me.MaxiMidiNum
                .MiniMidiNum = 60
                .MaxiMidiNum = 127
            End With
            Me.picGrid.Controls.Add(Me._UpLine)

            Me._DnLine = New LineHorizonMove
            With Me._DnLine
                .Parent = Me.picGrid
                .Width = Me.picGrid.Width
                .MidiNum = Me.MiniMidiNum
                .MiniMidiNum = 26
                .MaxiMidiNum = 58
            End With
            Me.picGrid.Controls.Add(Me._DnLine)

            ' Baseline sizes for the proportional rescaling done in later ReSizeControl calls.
            Me._Panel2_Width_Bef = Me.Panel2.Width
            Me._Panel2_Height_Bef = Me.Panel2.Height
            Me._HScroll_Maxi_Bef = Me.HScrollBar1.Maximum - Me.HScrollBar1.LargeChange
            Me._VScroll_Maxi_Bef = Me.VScrollBar1.Maximum - Me.VScrollBar1.LargeChange
            Me._Loaded = True

        ElseIf pCallState = eCallState.Zoom Then
            Dim iPaneLeft As Integer = Me.picGrid.Left
            Dim oEnmTmp As IEnumerator = Me.picGrid.Controls.GetEnumerator
            Do While oEnmTmp.MoveNext
                If TypeOf oEnmTmp.Current Is PictureBoxMidi Then
                    Dim oPictureBoxMidi As PictureBoxMidi = oEnmTmp.Current
                    ' Notes are hidden while the background repaints at the new scale, then moved
                    ' and shown again.
                    oPictureBoxMidi.Visible = False '見えない様にする
                End If
            Loop

            Me.picGrid.Refresh()    '背景を更新（ノートがズレる為）

            ' Setting _LineLeft.Zoom to the new zoom lets the timer keep advancing from the
            ' rescaled cursor position.
            Me._LineLeft.Left = Me.GetNotePixel(CType(Me.CurrentTick, Integer))
            Me._LineLeft.Zoom = Me._ZoomPer

            Me.LineTimeHead.Left = Me._LineLeft.Left
            Me.LineTimeBody.Left = Me._LineLeft.Left
            ' The scroll offset scales by the zoom ratio; for example, Left -400 going from 1 to
            ' 0.5 becomes -200.
            Me.picGridHead.Left = iPaneLeft * (Me._ZoomPer / Me._ZoomPer_Bef)
            Me.picGrid.Left = iPaneLeft * (Me._ZoomPer / Me._ZoomPer_Bef)

            ' If zooming out leaves blank space past the grid's right edge, the grid scrolls right
            ' to fill it.
            If Me.picGrid.Width - Math.Abs(Me.picGrid.Left) < Me.Panel2.Width Then
                Dim iDiff As Integer = Me.Panel2.Width - (Me.picGrid.Width - Math.Abs(Me.picGrid.Left))
                Me.ScrollHScroll(iDiff, True)
            End If

            Dim oEnm As IEnumerator = Me.picGrid.Controls.GetEnumerator
            Do While oEnm.MoveNext
                If TypeOf oEnm.Current Is PictureBoxMidi Then

                    Dim oPictureBoxMidi As PictureBoxMidi = oEnm.Current
                    ' Scaling existing pixels compounds rounding with each zoom, instead of
                    ' recomputing from ticks.
                    oPictureBoxMidi.Left = oPictureBoxMidi.Left * (Me._ZoomPer / Me._ZoomPer_Bef)
                    oPictureBoxMidi.Width = oPictureBoxMidi.Width * (Me._ZoomPer / Me._ZoomPer_Bef)
                    oPictureBoxMidi.Visible = True
                    oPictureBoxMidi.Refresh()
                End If
            Loop

        End If

        '各項目のレイアウトを制御する
        Me.ReSizeControl(pCallState)

        Me.picGrid.Refresh()
        Me.picGridHead.Refresh()

        If pCallState = eCallState.Load Then
            Me.ScrollInit()
        End If


        Return True

    End Function

    ''' <summary>
    ''' Marks notes whose evpa exceeds PowerLimit: red when pRedBarVisible is True, otherwise
    ''' transparent and borderless. Notes at or below the limit get back the default colour and
    ''' border from CreateNote.
    ''' </summary>
    Public Sub CheckEvpa(ByVal pRedBarVisible As Boolean)

        Dim oEnm As IEnumerator = Me.picGrid.Controls.GetEnumerator
        Do While oEnm.MoveNext
            If TypeOf oEnm.Current Is PictureBoxMidi Then

                Dim oPictureBoxMidi As PictureBoxMidi = oEnm.Current
                If oPictureBoxMidi.evpa > Me.PowerLimit Then
                    If pRedBarVisible = True Then
                        oPictureBoxMidi.BackColor = Color.Red
                        oPictureBoxMidi.BorderStyle = BorderStyle.None
                    Else
                        oPictureBoxMidi.BackColor = Color.Transparent
                        oPictureBoxMidi.BorderStyle = BorderStyle.None
                    End If
                Else
                    oPictureBoxMidi.BackColor = Color.FromArgb(128, 128, 255)
                    oPictureBoxMidi.BorderStyle = BorderStyle.FixedSingle
                End If
                oPictureBoxMidi.Refresh()
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Maps note n to y = 1311 − 10n: note 127 sits at 41, note 60 at 711 and note 0 at 1311, so
    ''' higher notes appear higher.
    ''' </summary>
    Public Function GetNoteTop(ByVal pMidNum As Integer) As Integer

        Const iBaseTop As Integer = 1310

        GetNoteTop = pMidNum * -10 + iBaseTop + 1

    End Function

    ''' <summary>
    ''' At zoom 1, 480 ticks become 24 pixels; at 0.25 they become 6. The result is Double, and
    ''' callers that assign it to an Integer round it.
    ''' </summary>
    Public Function GetNotePixel(ByVal pTick As Integer) As Double

        Return pTick * 0.05 * Me._ZoomPer

    End Function

    ''' <summary>
    ''' Inverse of GetNotePixel: 240 pixels at zoom 1 give 4800 ticks.
    ''' </summary>
    Public Function GetTick(ByVal pLocationX As Integer) As Double

        GetTick = pLocationX / (0.05 * Me._ZoomPer)

    End Function

    Private Sub picGridHead_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGridHead.MouseDown

        ' e.X is measured within picGridHead, which spans the whole grid, so no scroll offset is
        ' added.
        Me.CurrentTick = Me.GetTick(e.X)
        If Me._Playing = True Then
            RaiseEvent CurrentLineChanged(CType(Me.CurrentTick, Integer))
        End If
        Me.LineTimeHead.Left = e.X
        Me.LineTimeBody.Left = e.X
        Me.LineTimeHead.Visible = True
        Me.LineTimeBody.Visible = True

    End Sub

    ''' <summary>
    ''' At the default tempo of 100, a tick lasts 60/100/480 s = 1.25 ms, so 120 ticks give a 150 ms
    ''' interval. Tempo must be positive: at zero the interval is infinite and its Integer
    ''' conversion throws. The due time of 0 fires the first tick at once.
    ''' </summary>
    Public Sub ScrollPlaying()

        '１６分音符(♪)が移動する時間を算出
        Dim iBeatVal As Short = 120
        Dim iMsecByBeat As Double = 60 / Me._Tempo / 480 * 1000
        Me._TimerInterval = iMsecByBeat * iBeatVal

        Dim oTimerCallback As System.Threading.TimerCallback = AddressOf TimerPlayingScroll_Tick
        Me._TimerPlayScroll = New Threading.Timer(oTimerCallback, Nothing, 0, Me._TimerInterval)

        Me._PixelInterval = Me.GetNotePixel(iBeatVal)

        ' The timer starts from wherever the cursor currently stands.
        Me._LineLeft.Left = Me.LineTimeBody.Left
        Me._LineLeft.Zoom = Me._ZoomPer

        Me._Playing = True
        Me._PlayCounter = 0

    End Sub

    ''' <summary>
    ''' Moves the playback cursor to a given tick while playing; the call is ignored when stopped.
    ''' pCurrentTick is converted implicitly.
    ''' </summary>
    Public Sub ScrollEdite(ByVal pCurrentTick As Object)

        If Me._Playing = False Then
            Exit Sub
        End If

        Me.CurrentTick = CType(pCurrentTick, Double)

        Me._LineLeft.Left = Me.GetNotePixel(pCurrentTick)
        Me._LineLeft.Zoom = Me._ZoomPer

    End Sub

    '再生時のカーソル移動メソッド
    Private Sub TimerPlayingScroll_Tick()

        If Me._Playing = False Then
            Exit Sub
        End If

        If Me._LineLeft.Zoom = Me._ZoomPer Then
            '再生中にZoom数を変更した時、その数分加算しない

            If Me._ZoomPer = 0.25 Then  'ZoomPer=1/4=1/4拍換算(16分音符)の時、
                '偶数列ならば１ピクセル加算し、奇数列ならば２ピクセル加算する（ギャップが大きくならない様に）
                If Me._PlayCounter Mod 2 = 0 Then
                    ' Alternating 1 and 2 pixels averages the 1.5-pixel step that an Integer Left
                    ' cannot hold.
                    Me._PixelInterval = 1
                Else
                    Me._PixelInterval = 2
                End If
            End If

            Me._LineLeft.Left += Me._PixelInterval
            Me.CurrentTick = Me.GetTick(Me._LineLeft.Left)

            ' Only a call from another thread is forwarded; the thread-pool callback always meets
            ' this case.
            If Me.InvokeRequired = True Then
                Me.Invoke(Me._SetLineLeft, Me._LineLeft.Left)
            End If

        Else

            Dim iBeatVal As Short = 120
            Me._PixelInterval = Me.GetNotePixel(iBeatVal)

        End If
        Me._PlayCounter += 1

    End Sub

    ''' <summary>
    ''' Must follow ScrollPlaying, which creates the timer disposed here. CurrentTick is then taken
    ''' from the cursor's final pixel position.
    ''' </summary>
    Public Sub ScrollStop()

        Me._TimerPlayScroll.Dispose()
        Me._Playing = False
        Me.LineTimeHead.Visible = True
        Me.CurrentTick = Me.GetTick(Me.LineTimeBody.Left)

    End Sub

    ''' <summary>
    ''' Signature of DemandExec, so it can be passed to Invoke with one Double argument.
    ''' </summary>
    Public Delegate Sub SetLineLeft(ByVal pVal As Double)

    ''' <summary>
    ''' Runs on the UI thread. It places both cursor lines at pVal and pages the view when the
    ''' cursor leaves the visible area.
    ''' </summary>
    Private Sub DemandExec(ByVal pVal As Double)

        Me.LineTimeBody.Visible = False '再描画に不具合があるので消去
        Me.LineTimeHead.Visible = False
        Me.LineTimeBody.Left = pVal
        Me.LineTimeBody.Visible = True
        Me.LineTimeHead.Left = Me.LineTimeBody.Left

        Dim iLeft As Integer = Me.LineTimeBody.Left - Math.Abs(Me.picGrid.Left)

        ' The view pages forward when the cursor passes about 83% of the panel; with a 600-pixel
        ' panel it jumps 450 pixels once past 500.
        If iLeft > Me.Panel2.Width * (1 / 1.2) Then
            Dim iNewValue As Integer = Me.HScrollBar1.Value + CType(Me.Panel2.Width * 0.75, Integer)
            Dim iOldValue As Integer = Me.HScrollBar1.Value
            Me.ScrollPaging(iOldValue, iNewValue)
        ElseIf Me.LineTimeBody.Left < Math.Abs(Me.picGrid.Left) Then
            ' Scrolls back so that the cursor stands at the left edge.
            Dim iNewValue As Integer = Me.LineTimeBody.Left
            Dim iOldValue As Integer = Me.HScrollBar1.Value
            Me.ScrollPaging(iOldValue, iNewValue)
        End If

    End Sub

    ''' <summary>
    ''' Clamps the target value to the range the bar can reach, sets it, and shifts the strips by
    ''' the difference. The Object parameters are converted implicitly to Integer.
    ''' </summary>
    Public Sub ScrollPaging(ByVal pOldValue As Object, ByVal pNewValue As Object)

        '再生中のPaging処理が怪しかったので、整理した処理に


        Dim iNewValue As Integer = CType(pNewValue, Integer)
        Dim iOldValue As Integer = CType(pOldValue, Integer)

        If iNewValue >= Me.HScrollBar1.Maximum - Me.HScrollBar1.LargeChange Then
            iNewValue = Me.HScrollBar1.Maximum - Me.HScrollBar1.LargeChange
        End If

        If iNewValue <= Me.HScrollBar1.Minimum Then
            iNewValue = Me.HScrollBar1.Minimum
        End If

        Dim iDiff As Integer = iOldValue - iNewValue
        Me.HScrollBar1.Value -= iDiff
        Me.ScrollHScroll(iOldValue, iNewValue)

    End Sub

    ''' <summary>
    ''' Releases the data, timer, child controls and images. picGrid and picPiano become Nothing,
    ''' and the scroll, paint and layout methods all read them, so this must be the last call.
    ''' </summary>
    Public Sub Close()

        Me._PartListCollection = Nothing
        ' A running playback timer is stopped, so no tick touches the released controls.
        Me._Playing = False
        If Me._TimerPlayScroll IsNot Nothing Then Me._TimerPlayScroll.Dispose()
        Me._TimerPlayScroll = Nothing

        Me.picGrid.Controls.Clear()
        Me.picGrid.Image = Nothing
        Me.picGrid = Nothing

        Me.picPiano.Image = Nothing
        Me.picPiano = Nothing
        Me._BmpHead = Nothing
        Me._BmpGrid = Nothing
        Me._UpLine = Nothing
        Me._DnLine = Nothing

    End Sub

    ''' <summary>
    ''' Repaints the grid background on each paint of picGrid.
    ''' </summary>
    Private Sub picGrid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picGrid.Paint

        Me.CreateImageGridBody(e.Graphics)

    End Sub

    Private Sub picPianoHead_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picPianoHead.Paint

        Me.CreateImagePianoHead(e.Graphics)

    End Sub

    Private Sub picGridHead_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picGridHead.Paint

        Me.CreateImageGridHead(e.Graphics)

    End Sub

    ''' <summary>
    ''' Upper boundary line moved: the value is stored and re-raised to the host.
    ''' </summary>
    Private Sub _UpLine_MidiNumChanged(ByVal pMidiNum As Integer) Handles _UpLine.MidiNumChanged

        Me.MaxiMidiNum = pMidiNum
        RaiseEvent MaxMidiNumChanged(pMidiNum)

    End Sub

    Private Sub _DnLine_MidiNumChanged(ByVal pMidiNum As Integer) Handles _DnLine.MidiNumChanged

        Me.MiniMidiNum = pMidiNum
        RaiseEvent MiniMidiNumChanged(pMidiNum)

    End Sub

    ''' <summary>
    ''' Tells CreateNote what to do: Load rebuilds everything, Zoom rescales, and System comes from
    ''' a plain resize.
    ''' </summary>
    Public Enum eCallState
        System
        Load
        Zoom
    End Enum

    ''' <summary>
    ''' Cursor pixel position and the zoom it was computed at, shared between the timer callback and
    ''' the UI methods.
    ''' </summary>
    Public Structure LineLeft
        Dim Left As Integer
        Dim Zoom As Single
    End Structure

End Class
