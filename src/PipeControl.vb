' Draws an industrial pipe as a Windows Forms control: a two-colour gradient body and, while
' Animate is on, a train of ForeColor markers moving along it. A timer owned by the control builds
' each frame in an off-screen bitmap and copies it to the screen through CreateGraphics, seeding,
' stepping, adding and dropping markers in one shared collection as it goes. Any change of angle
' or size empties that collection, and the next tick rebuilds it from scratch. Moving the control
' while Magnet is on scans the parent form's top-level controls and resizes and repositions the
' pipe against any PipeJoint or PipeSplit it overlaps. A License object's LicenseExpired event can
' switch every later frame to an expired notice, and closing the parent form stops the timer for
' good.
Imports System.ComponentModel
''' <summary>
''' Draws itself from tmrUpdate on every tick rather than from Paint. Flow markers are kept in
''' myColl as Marker objects, oldest first. With Magnet on, moving the pipe onto a PipeJoint or
''' PipeSplit on the same form resizes it and snaps it against that part.
''' </summary>
Public Class PipeControl
    ''' <summary>
    ''' Declared WithEvents so that myLicense_LicenseExpired receives its event. It is created in
    ''' PipeControl_Load only outside the designer, so in the designer it stays Nothing, and the Try
    ''' in PipeControl_Disposed absorbs the call made on it there.
    ''' </summary>
    Private WithEvents myLicense As License


    ''' <summary>
    ''' Colour at the two long edges of the pipe. The gradient runs from this colour at each edge to
    ''' PipeColor2 along the centre line.
    ''' </summary>
    Private mColor1 As Color = Color.Green
    ''' <summary>
    ''' Colour along the centre line of the pipe body, where the two gradient brushes in
    ''' tmrUpdate_Tick meet.
    ''' </summary>
    Private mColor2 As Color = Color.Lime
    ''' <summary>
    ''' Held as an Integer and converted to and from PipeStyles by the Style property. The Select
    ''' Case in tmrUpdate_Tick reads it on every tick, so a change shows on the next frame without
    ''' the markers being reset.
    ''' </summary>
    Private mStyle As Integer
    ''' <summary>
    ''' Values below 2 mean a horizontal pipe and 2 or above a vertical one. The tick, the Angle
    ''' setter and all the snapping code branch on that split. Only the Angle setter changes it, and
    ''' that setter also keeps Width and Height in step with it.
    ''' </summary>
    Private mDir As Integer
    ''' <summary>
    ''' Flow markers, oldest first, keyed by their key as a string. Emptied whenever the geometry
    ''' changes.
    ''' </summary>
    Private myColl As New Collection
    ''' <summary>
    ''' Signed pixels per tick, applied as lStep in tmrUpdate_Tick. With the default of 5, a marker
    ''' crosses a 100-pixel pipe in about 20 ticks.
    ''' </summary>
    Private mSpeed As Integer = 5
    ''' <summary>
    ''' With this off, the tick still draws the pipe body but neither moves nor draws the markers.
    ''' They stay in myColl as they are, so turning it back on resumes from the same positions
    ''' unless the geometry changed in between.
    ''' </summary>
    Private bOn As Boolean = False
    ''' <summary>
    ''' Read only in PipeControl_LocationChanged. While it is False, moving the control never
    ''' resizes or snaps it.
    ''' </summary>
    Private bMagnet As Boolean = True
    Private bInvert As Boolean
    ''' <summary>
    ''' Set only by myLicense_LicenseExpired and never cleared here. Once set, every later tick
    ''' paints the expired frame in place of the pipe.
    ''' </summary>
    Private bExpired As Boolean
    ''' <summary>
    ''' Set in PipeControl_Load. Until then the tick draws nothing, because the handle and parent
    ''' are not yet in place.
    ''' </summary>
    Private bLoaded As Boolean
    ''' <summary>
    ''' Set only in ParentForm_Closed. The last line of tmrUpdate_Tick reads it to decide whether to
    ''' restart the timer.
    ''' </summary>
    Private bDisposed As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' These styles govern the control's own Paint cycle, and ResizeRedraw invalidates the
        ' control on every resize. The animated frame is composed in a bitmap in tmrUpdate_Tick
        ' and pushed with CreateGraphics, so its smoothness comes from that bitmap and not from
        ' DoubleBuffer.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

    End Sub

#Region " Public Properties "
    ''' <summary>
    ''' Stored only. Snapping happens later, when the control's location changes, so switching this
    ''' on does not move the pipe by itself.
    ''' </summary>
    <Browsable(True), Category("Appearance"), Description("")> _
     Public Property Magnet() As Boolean
        Get
            Return bMagnet
        End Get
        Set(ByVal Value As Boolean)
            bMagnet = Value
        End Set
    End Property
    ''' <summary>
    ''' Takes effect on the next tick. It is not linked to tmrUpdate.Enabled: the timer keeps
    ''' running and redrawing the body either way.
    ''' </summary>
    <Browsable(True), Category("Appearance"), Description("Animate Pipe")> _
     Public Property Animate() As Boolean
        Get
            Return bOn
        End Get
        Set(ByVal Value As Boolean)
            bOn = Value
        End Set
    End Property
    <Browsable(True), Description("Invert OPC Value"), Category("Appearance")> _
    Public Property Invert() As Boolean
        Get
            Return bInvert
        End Get
        Set(ByVal Value As Boolean)
            bInvert = Value
        End Set
    End Property
    <Browsable(True), Category("Appearance"), Description("Outer Pipe Color")> _
    Public Property PipeColor1() As Color
        Get
            Return mColor1
        End Get
        Set(ByVal Value As Color)
            mColor1 = Value
        End Set
    End Property
    <Browsable(True), Category("Appearance"), Description("Inner Pipe Color")> _
    Public Property PipeColor2() As Color
        Get
            Return mColor2
        End Get
        Set(ByVal Value As Color)
            mColor2 = Value
        End Set
    End Property
    ''' <summary>
    ''' The stored Integer converts straight to the enum, so a value with no matching PipeStyles
    ''' member draws no markers, because the Select Case in tmrUpdate_Tick has no Case Else.
    ''' </summary>
    <Browsable(True), Category("Appearance"), Description("Pipe Style")> _
    Public Property Style() As PipeStyles
        Get
            Return mStyle
        End Get
        Set(ByVal Value As PipeStyles)
            mStyle = Value
        End Set
    End Property
    <Browsable(True), Category("Appearance"), Description("Pipe Angle")> _
     Public Property Angle() As PipeAngles
        Get
            Return mDir
        End Get
        Set(ByVal Value As PipeAngles)
            ' A change between a horizontal angle (0 or 180) and a vertical one (90 or 270) swaps
            ' Width and Height, so the pipe keeps its length and thickness. For example, a 100 by
            ' 20 pipe at Angle0 set to Angle90 becomes 20 wide and 100 high. A change within the
            ' same orientation leaves the size alone.
            Select Case Value
                Case PipeAngles.Angle0, PipeAngles.Angle180
                    If mDir = PipeAngles.Angle90 Or mDir = PipeAngles.Angle270 Then
                        Dim X As Integer = Height
                        Height = Width
                        Width = X
                    End If
                Case PipeAngles.Angle270, PipeAngles.Angle90
                    If mDir = PipeAngles.Angle0 Or mDir = PipeAngles.Angle180 Then
                        Dim X As Integer = Height
                        Height = Width
                        Width = X
                    End If
            End Select
            ' The swap above already raises Resize, which empties myColl. An Angle0 to Angle180
            ' change causes no resize, though, and the old positions would then run from the wrong
            ' edge, so the collection is emptied here as well.
            mDir = Value
            While myColl.Count > 0
                myColl.Remove(1)
            End While
        End Set
    End Property
    <Browsable(True), Category("Appearance"), Description("Pipe Speed")> _
    Public Property Speed() As Integer
        Get
            Return mSpeed
        End Get
        Set(ByVal Value As Integer)
            ' Pixels per tick, not range-checked. At zero or below, the seeding loop in
            ' tmrUpdate_Tick is skipped. The timer keeps its default 100 ms interval, so Speed 5
            ' moves markers about 50 px a second.
            mSpeed = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Each tick renders one complete frame: it works out the entry edge and step for mDir, fills
    ''' the gradient body, then either seeds a full pipe of markers or moves, draws, trims and
    ''' extends the existing ones, and finally copies the bitmap to the screen. All marker state
    ''' lives in myColl between ticks, so this method is the only place that moves markers.
    ''' </summary>
    Private Sub tmrUpdate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrUpdate.Tick

        ' Before Load nothing is drawn, nor at zero width or height, where no bitmap can be made.
        ' A hidden control skips the frame, but the timer keeps running because it is switched
        ' off only after these checks.
        If Not bLoaded Or Width = 0 Or Height = 0 Then Exit Sub
        If Not Me.Visible Then Exit Sub
        ' The timer stays off while the frame is built and is switched back on at the end only
        ' while bDisposed is False. This is how a closed form stops the animation for good.
        tmrUpdate.Enabled = False
        ' Used only by the seeding loop, which ends once the first marker has been dropped from
        ' the far end.
        Dim bDone As Boolean
        ' A new bitmap the size of the control is made for every frame and disposed at the end, so
        ' a resize between ticks needs no extra handling here.
        Dim bmpDraw As New Bitmap(Width, Height)
        Dim grpDraw As Graphics = Graphics.FromImage(bmpDraw)
        Dim lStep As Long
        Dim lPos As Long
        Dim lHeight As Long
        Dim lWidth As Long
        Dim lLength As Long

        Dim screenGraphics As Graphics
        screenGraphics = Me.CreateGraphics
        ' Static locals in an instance method are kept per control, so each pipe numbers its own
        ' markers. The number becomes the marker's string key in myColl and is reset to 0 after
        ' passing 10000.
        Static lkey As Long

        'Detmine Exterior Perimeter of Pipe

        If Not bExpired Then
            Try
                ' mDir 0 and 1 lay the pipe out horizontally, 2 and 3 vertically. lPos is the
                ' entry edge and lStep the signed pixels per tick: Angle0 runs left to right,
                ' Angle180 right to left, Angle270 bottom to top, Angle90 top to bottom.
                If mDir = PipeAngles.Angle0 Then
                    lHeight = Height
                    lWidth = Width
                    lPos = 0
                    lStep = mSpeed
                ElseIf mDir = PipeAngles.Angle180 Then
                    lHeight = Height
                    lWidth = Width
                    lPos = lWidth
                    lStep = mSpeed * -1
                ElseIf mDir = PipeAngles.Angle270 Then
                    lHeight = Height
                    lWidth = Width
                    lPos = lHeight
                    lStep = mSpeed * -1
                ElseIf mDir = PipeAngles.Angle90 Then
                    lHeight = Height
                    lWidth = Width
                    lPos = 0
                    lStep = mSpeed
                End If
                ' lLength is the thickness of the pipe across the flow, not its length: the height
                ' for a horizontal pipe and the width for a vertical one. Marker size, spacing and
                ' the exit margin are all derived from it; for example, a 100 by 20 horizontal
                ' pipe gives lLength 20, markers 10 pixels across and a 5-pixel margin.
                If mDir < 2 Then
                    lLength = lHeight
                Else
                    lLength = lWidth
                End If
                'draw exterior pipe
                Dim brush1 As Drawing2D.LinearGradientBrush
                Dim brush2 As Drawing2D.LinearGradientBrush

                ' Each brush covers one half of the pipe's thickness. For a 100 by 20 horizontal
                ' pipe, brush1 runs from PipeColor1 at y 0 to PipeColor2 at y 10, and brush2
                ' starts 2 pixels above the centre, at y 8, and runs from PipeColor2 back toward
                ' PipeColor1 over 20 pixels.
                If mDir < 2 Then
                    brush1 = New Drawing2D.LinearGradientBrush(New RectangleF(0, 0, lWidth, lHeight / 2), Me.mColor1, Me.mColor2, Drawing2D.LinearGradientMode.Vertical)
                    brush2 = New Drawing2D.LinearGradientBrush(New RectangleF(0, lHeight / 2 - 2, lWidth, lHeight), Me.mColor2, Me.mColor1, Drawing2D.LinearGradientMode.Vertical)
                Else
                    brush1 = New Drawing2D.LinearGradientBrush(New RectangleF(0, 0, lWidth / 2, lHeight), Me.mColor1, Me.mColor2, Drawing2D.LinearGradientMode.Horizontal)
                    brush2 = New Drawing2D.LinearGradientBrush(New RectangleF(lWidth / 2 - 2, 0, lWidth, lHeight), Me.mColor2, Me.mColor1, Drawing2D.LinearGradientMode.Horizontal)
                End If
                ' brush1 fills the whole pipe first, then brush2 overpaints from the centre line
                ' to the far edge. The result is a body shaded from the edge colour to the centre
                ' colour on both sides.
                If mDir < 2 Then
                    grpDraw.FillRectangle(brush1, New RectangleF(0, 0, lWidth, lHeight))
                    grpDraw.FillRectangle(brush2, New RectangleF(0, lHeight / 2, lWidth, lHeight))
                Else
                    grpDraw.FillRectangle(brush1, New RectangleF(0, 0, lWidth, lHeight))
                    grpDraw.FillRectangle(brush2, New RectangleF(lWidth / 2, 0, lWidth, lHeight))
                End If

                ' Every marker shape, and the ScrewFeeder bar, is filled with the control's
                ' ForeColor through this one brush.
                Dim brush3 As New SolidBrush(Me.ForeColor)

                If bOn Then
                    ' An empty collection means this is the first animated tick, or the geometry
                    ' was just reset. The pipe is then rebuilt in full before any marker is drawn,
                    ' so markers do not appear to enter an empty pipe one at a time.
                    If myColl.Count = 0 Then
                        Dim myPipe As New Marker
                        lkey += 1
                        myPipe.Pos = lPos
                        myPipe.key = lkey
                        myColl.Add(myPipe, myPipe.key.ToString)

                        ' Fills the pipe before anything is drawn. Markers are stepped along
                        ' without drawing, and a new one is added each time the newest has come
                        ' half a thickness in. The loop stops once the oldest marker has left the
                        ' far end. Speed must be above zero: at zero or below, the oldest marker
                        ' never reaches the far end, so the loop is skipped and only the first
                        ' marker stands at the entry edge until Speed is above zero again.
                        Do Until bDone Or mSpeed <= 0
                            ' The last item is the newest marker, because Collection.Add appends
                            ' and removal only ever takes the first item.
                            myPipe = myColl.Item(myColl.Count)
                            If mDir = PipeAngles.Angle0 Then
                                ' Worked for a 100 by 20 pipe at Speed 5: the first marker starts
                                ' at 0, and once the newest passes 10 (lLength / 2) a new one is
                                ' added at -10. That newest one needs five steps to pass 10 again,
                                ' so markers end up 25 pixels apart.
                                If myPipe.Pos > lLength / 2 Then
                                    Dim myNewPipe As New Marker
                                    lkey += 1
                                    myNewPipe.Pos = CLng(-(lHeight / 2) + lPos)
                                    myNewPipe.key = lkey
                                    myColl.Add(myNewPipe, myNewPipe.key.ToString)
                                End If
                            ElseIf mDir = PipeAngles.Angle180 Then
                                ' Right-to-left mirror of the Angle0 test: for a 100-wide pipe, a
                                ' new marker is added at 110 once the newest has moved below 90.
                                If myPipe.Pos < lWidth - lLength / 2 Then
                                    Dim myNewPipe As New Marker
                                    lkey += 1
                                    myNewPipe.Pos = CLng(lLength / 2 + lPos)
                                    myNewPipe.key = lkey
                                    myColl.Add(myNewPipe, myNewPipe.key.ToString)
                                End If
                            ElseIf mDir = PipeAngles.Angle270 Then
                                ' Bottom-to-top, with lLength being the width: a new marker is
                                ' added just below the bottom edge once the newest has risen more
                                ' than half the width above it.
                                If myPipe.Pos < lHeight - lLength / 2 Then
                                    Dim myNewPipe As New Marker
                                    lkey += 1
                                    myNewPipe.Pos = CLng(lLength / 2 + lPos)
                                    myNewPipe.key = lkey
                                    myColl.Add(myNewPipe, myNewPipe.key.ToString)
                                End If
                            ElseIf mDir = PipeAngles.Angle90 Then
                                ' Top-to-bottom: a new marker is added half the width above the
                                ' top edge once the newest has passed half the width down.
                                If myPipe.Pos > lLength / 2 Then
                                    Dim myNewPipe As New Marker
                                    lkey += 1
                                    myNewPipe.Pos = CLng(-(lWidth / 2) + lPos)
                                    myNewPipe.key = lkey
                                    myColl.Add(myNewPipe, myNewPipe.key.ToString)
                                End If
                            End If
                            ' Item 1 is the oldest marker, the one furthest along the flow.
                            myPipe = myColl.Item(1)
                            If mDir = PipeAngles.Angle0 Then
                                ' For the 100 by 20 example the oldest marker is dropped once it
                                ' passes 105, which is the width plus a quarter of the thickness.
                                ' Setting bDone on that first drop ends seeding, with the pipe
                                ' full and spaced as it will be while running.
                                If myPipe.Pos > lWidth + CLng((lLength / 2) / 2) Then
                                    myColl.Remove(myPipe.key.ToString)
                                    bDone = True
                                End If
                            ElseIf mDir = PipeAngles.Angle180 Then
                                If myPipe.Pos < 0 Then
                                    myColl.Remove(myPipe.key.ToString)
                                    bDone = True
                                End If
                            ElseIf mDir = PipeAngles.Angle270 Then
                                If myPipe.Pos < 0 Then
                                    myColl.Remove(myPipe.key.ToString)
                                    bDone = True
                                End If
                            ElseIf mDir = PipeAngles.Angle90 Then
                                If myPipe.Pos > lHeight + CLng((lLength / 2) / 2) Then
                                    myColl.Remove(myPipe.key.ToString)
                                    bDone = True
                                End If
                            End If
                            ' Every marker, including one added earlier in this same pass, is
                            ' moved one step before the next pass checks again.
                            For Each myPipe In myColl
                                myPipe.Pos += lStep
                            Next
                        Loop
                    Else
                        ' Normal animated tick: each marker is moved first and then drawn at its
                        ' new position. Trimming and extending come after drawing, so a marker
                        ' added here is first drawn on the next tick.
                        Dim myPipe As Marker
                        For Each myPipe In myColl
                            myPipe.Pos += lStep
                            ' mStyle picks the marker shape, drawn in ForeColor: a square, a
                            ' circle, a triangle pointing along the flow, a slanted four-sided
                            ' shape (Slash), or the same shape plus a thin bar along the pipe's
                            ' centre line (ScrewFeeder).
                            Select Case mStyle
                                ' Pos is the leading-left or top edge of the square, and the
                                ' square is half the thickness, centred across the pipe. For a
                                ' pipe 20 high the square is 10 by 10, at y 5, spanning Pos to Pos
                                ' + 10.
                                Case PipeStyles.Square
                                    If mDir < 2 Then
                                        grpDraw.FillRectangle(brush3, CSng(myPipe.Pos), CSng(CLng((CLng(lLength) / 2) / 2)), CLng(CLng(lLength) / 2), CLng(CLng(lLength) / 2))
                                    Else
                                        grpDraw.FillRectangle(brush3, CLng((CLng(lLength) / 2) / 2), CSng(myPipe.Pos), CLng(CLng(lLength) / 2), CLng(CLng(lLength) / 2))
                                    End If
                                Case PipeStyles.Ellipse
                                    If mDir < 2 Then
                                        grpDraw.FillEllipse(brush3, CSng(myPipe.Pos), CSng(CLng((CLng(lLength) / 2) / 2)), CLng(CLng(lLength) / 2), CLng(CLng(lLength) / 2))
                                    Else
                                        grpDraw.FillEllipse(brush3, CLng((CLng(lLength) / 2) / 2), CSng(myPipe.Pos), CLng(CLng(lLength) / 2), CLng(CLng(lLength) / 2))
                                    End If
                                ' The base sits on Pos and spans the middle half of the thickness.
                                ' The tip is half the thickness ahead of Pos in the direction of
                                ' flow and lies on the centre line, so the triangle points the way
                                ' the markers move.
                                Case PipeStyles.Trangle
                                    Dim myPoints(2) As PointF
                                    If mDir < 2 Then
                                        myPoints(0).X = myPipe.Pos
                                        myPoints(0).Y = (lHeight / 2) / 2
                                        myPoints(1).X = myPipe.Pos
                                        myPoints(1).Y = lHeight - (lHeight / 2) / 2
                                        If mDir = PipeAngles.Angle0 Then
                                            myPoints(2).X = myPipe.Pos + (lLength / 2)
                                            myPoints(2).Y = lHeight / 2
                                        ElseIf mDir = PipeAngles.Angle180 Then
                                            myPoints(2).X = myPipe.Pos - (lLength / 2)
                                            myPoints(2).Y = lHeight / 2
                                        End If
                                    Else
                                        myPoints(0).Y = myPipe.Pos
                                        myPoints(0).X = (lLength / 2) / 2
                                        myPoints(1).Y = myPipe.Pos
                                        myPoints(1).X = lWidth - (lLength / 2) / 2
                                        If mDir = PipeAngles.Angle90 Then
                                            myPoints(2).Y = myPipe.Pos + (lLength / 2)
                                            myPoints(2).X = lWidth / 2
                                        ElseIf mDir = PipeAngles.Angle270 Then
                                            myPoints(2).Y = myPipe.Pos - (lLength / 2)
                                            myPoints(2).X = lWidth / 2
                                        End If
                                    End If
                                    grpDraw.FillPolygon(brush3, myPoints)
                                ' Four points: two on the top quarter line and two on the bottom
                                ' quarter line, shifted against each other by the flow direction.
                                ' For Angle0 the top edge runs from Pos - q to Pos and the bottom
                                ' edge from Pos + q to Pos + 2q, where q is a quarter of the
                                ' thickness.
                                Case PipeStyles.Slash
                                    Dim myPoints(3) As PointF
                                    If mDir < 2 Then
                                        myPoints(0).X = myPipe.Pos
                                        myPoints(0).Y = (lHeight / 2) / 2
                                        If mDir = PipeAngles.Angle0 Then
                                            myPoints(1).X = myPipe.Pos - ((lLength / 2) / 2)
                                            myPoints(1).Y = (lHeight / 2) / 2
                                            myPoints(2).X = myPipe.Pos + ((lLength / 2) / 2)
                                            myPoints(2).Y = lHeight - (lHeight / 2) / 2
                                            myPoints(3).X = myPipe.Pos + (lLength / 2)
                                            myPoints(3).Y = lHeight - (lHeight / 2) / 2
                                        Else
                                            myPoints(1).X = myPipe.Pos + ((lLength / 2) / 2)
                                            myPoints(1).Y = (lHeight / 2) / 2
                                            myPoints(2).X = myPipe.Pos - ((lLength / 2) / 2)
                                            myPoints(2).Y = lHeight - (lHeight / 2) / 2
                                            myPoints(3).X = myPipe.Pos - (lLength / 2)
                                            myPoints(3).Y = lHeight - (lHeight / 2) / 2
                                        End If
                                    Else
                                        myPoints(0).Y = myPipe.Pos
                                        myPoints(0).X = (lWidth / 2) / 2
                                        If mDir = PipeAngles.Angle90 Then
                                            myPoints(1).Y = myPipe.Pos - ((lLength / 2) / 2)
                                            myPoints(1).X = (lWidth / 2) / 2
                                            myPoints(2).Y = myPipe.Pos + ((lLength / 2) / 2)
                                            myPoints(2).X = lWidth - (lLength / 2) / 2
                                            myPoints(3).Y = myPipe.Pos + (lLength / 2)
                                            myPoints(3).X = lWidth - (lLength / 2) / 2
                                        Else
                                            myPoints(1).Y = myPipe.Pos + ((lLength / 2) / 2)
                                            myPoints(1).X = (lWidth / 2) / 2
                                            myPoints(2).Y = myPipe.Pos - ((lLength / 2) / 2)
                                            myPoints(2).X = lWidth - (lLength / 2) / 2
                                            myPoints(3).Y = myPipe.Pos - (lLength / 2)
                                            myPoints(3).X = lWidth - (lLength / 2) / 2
                                        End If
                                    End If
                                    grpDraw.FillPolygon(brush3, myPoints)
                                ' Same outline as Slash. The ScrewFeeder style differs only in the
                                ' centre bar drawn after the polygon.
                                Case PipeStyles.ScrewFeeder
                                    Dim myPoints(3) As PointF
                                    If mDir < 2 Then
                                        myPoints(0).X = myPipe.Pos
                                        myPoints(0).Y = (lHeight / 2) / 2
                                        If mDir = PipeAngles.Angle0 Then
                                            myPoints(1).X = myPipe.Pos - ((lLength / 2) / 2)
                                            myPoints(1).Y = (lHeight / 2) / 2
                                            myPoints(2).X = myPipe.Pos + ((lLength / 2) / 2)
                                            myPoints(2).Y = lHeight - (lHeight / 2) / 2
                                            myPoints(3).X = myPipe.Pos + (lLength / 2)
                                            myPoints(3).Y = lHeight - (lHeight / 2) / 2
                                        Else
                                            myPoints(1).X = myPipe.Pos + ((lLength / 2) / 2)
                                            myPoints(1).Y = (lHeight / 2) / 2
                                            myPoints(2).X = myPipe.Pos - ((lLength / 2) / 2)
                                            myPoints(2).Y = lHeight - (lHeight / 2) / 2
                                            myPoints(3).X = myPipe.Pos - (lLength / 2)
                                            myPoints(3).Y = lHeight - (lHeight / 2) / 2
                                        End If
                                    Else
                                        myPoints(0).Y = myPipe.Pos
                                        myPoints(0).X = (lWidth / 2) / 2
                                        If mDir = PipeAngles.Angle90 Then
                                            myPoints(1).Y = myPipe.Pos - ((lLength / 2) / 2)
                                            myPoints(1).X = (lWidth / 2) / 2
                                            myPoints(2).Y = myPipe.Pos + ((lLength / 2) / 2)
                                            myPoints(2).X = lWidth - (lLength / 2) / 2
                                            myPoints(3).Y = myPipe.Pos + (lLength / 2)
                                            myPoints(3).X = lWidth - (lLength / 2) / 2
                                        Else
                                            myPoints(1).Y = myPipe.Pos + ((lLength / 2) / 2)
                                            myPoints(1).X = (lWidth / 2) / 2
                                            myPoints(2).Y = myPipe.Pos - ((lLength / 2) / 2)
                                            myPoints(2).X = lWidth - (lWidth / 2) / 2
                                            myPoints(3).Y = myPipe.Pos - (lLength / 2)
                                            myPoints(3).X = lWidth - (lLength / 2) / 2
                                        End If
                                    End If
                                    grpDraw.FillPolygon(brush3, myPoints)
                                    ' The bar is an eighth of the thickness and centred. For a
                                    ' pipe 32 high it runs the full width at y 14 with a height of
                                    ' 4. It is drawn once for each marker, always at the same
                                    ' place, so it is only seen while at least one marker exists.
                                    If mDir < 2 Then
                                        grpDraw.FillRectangle(brush3, New RectangleF(0, CLng((lHeight / 2) - (lHeight / 16)), lWidth, CLng(lHeight / 8)))
                                    Else
                                        grpDraw.FillRectangle(brush3, New RectangleF(CLng((lWidth / 2) - (lWidth / 16)), 0, CLng(lWidth / 8), lHeight))
                                    End If
                            End Select
                        Next
                        ' At most one marker leaves per tick. Here the exit margin for Angle0 is a
                        ' quarter of the height, the same value as a quarter of lLength for a
                        ' horizontal pipe, so a 100 by 20 pipe drops its oldest marker once it
                        ' passes 105.
                        myPipe = myColl.Item(1)
                        If mDir = PipeAngles.Angle0 Then
                            If myPipe.Pos > lWidth + CLng((lHeight / 2) / 2) Then
                                myColl.Remove(myPipe.key.ToString)
                            End If
                        ElseIf mDir = PipeAngles.Angle180 Then
                            If myPipe.Pos < -CLng((lLength / 2) / 2) Then
                                myColl.Remove(myPipe.key.ToString)
                            End If
                        ElseIf mDir = PipeAngles.Angle270 Then
                            If myPipe.Pos < -CLng((lLength / 2) / 2) Then
                                myColl.Remove(myPipe.key.ToString)
                            End If
                        ElseIf mDir = PipeAngles.Angle90 Then
                            If myPipe.Pos > lHeight + CLng((lLength / 2) / 2) Then
                                myColl.Remove(myPipe.key.ToString)
                            End If
                        End If
                        ' The spawn rule matches the seeding loop. The new marker starts half a
                        ' thickness outside the entry edge, for example at -10 on a 20-high Angle0
                        ' pipe, so it slides into view over the next ticks instead of appearing
                        ' suddenly.
                        myPipe = myColl.Item(myColl.Count)
                        If mDir = PipeAngles.Angle0 Then
                            If myPipe.Pos > lLength / 2 Then
                                Dim myNewPipe As New Marker
                                lkey += 1
                                myNewPipe.Pos = CLng(-(lLength / 2) + lPos)
                                myNewPipe.key = lkey
                                myColl.Add(myNewPipe, myNewPipe.key.ToString)
                            End If
                        ElseIf mDir = PipeAngles.Angle180 Then
                            If myPipe.Pos < lWidth - lLength / 2 Then
                                Dim myNewPipe As New Marker
                                lkey += 1
                                myNewPipe.Pos = CLng(lLength / 2 + lPos)
                                myNewPipe.key = lkey
                                myColl.Add(myNewPipe, myNewPipe.key.ToString)
                            End If
                        ElseIf mDir = PipeAngles.Angle270 Then
                            If myPipe.Pos < lHeight - lLength / 2 Then
                                Dim myNewPipe As New Marker
                                lkey += 1
                                myNewPipe.Pos = CLng(lLength / 2 + lPos)
                                myNewPipe.key = lkey
                                myColl.Add(myNewPipe, myNewPipe.key.ToString)
                            End If
                        ElseIf mDir = PipeAngles.Angle90 Then
                            If myPipe.Pos > lLength / 2 Then
                                Dim myNewPipe As New Marker
                                lkey += 1
                                myNewPipe.Pos = CLng(-(lLength / 2) + lPos)
                                myNewPipe.key = lkey
                                myColl.Add(myNewPipe, myNewPipe.key.ToString)
                            End If
                        End If
                    End If
                End If
                ' Reached only when the drawing above completes. An exception anywhere in the
                ' block skips these lines, and the empty Catch lets the frame still be shown with
                ' whatever was drawn so far.
                brush1.Dispose()
                brush2.Dispose()
                brush3.Dispose()
            Catch
            End Try
        Else
            ' Expired frame: the whole control turns black, with the red text in the control's
            ' Font at the top-left corner. Markers are neither moved nor drawn while this is in
            ' effect.
            Dim brush1 As New SolidBrush(Color.Black)
            Dim brush2 As New SolidBrush(Color.Red)
            grpDraw.FillRectangle(brush1, New RectangleF(0, 0, Me.Width, Me.Height))
            grpDraw.DrawString("DEMO EXPIRED", Me.Font, brush2, 0, 0)
            brush1.Dispose()
            brush2.Dispose()

        End If
        ' The bitmap's Graphics is released before the bitmap is drawn, so all drawing is finished
        ' by then. The screen copy is the only output of the frame; any exception here is
        ' swallowed and the bitmap is still disposed below.
        Try
            grpDraw.Dispose()
            screenGraphics.DrawImage(bmpDraw, 0, 0, Width, Height)
            screenGraphics.Dispose()
        Catch
        End Try
        bmpDraw.Dispose()
        ' Keeps the string keys short. Numbering starts again from 1 on the next marker.
        If lkey > 10000 Then lkey = 0
        If Not bDisposed Then tmrUpdate.Enabled = True
    End Sub
    ''' <summary>
    ''' One flow marker. Pos is its coordinate along the flow axis (x for horizontal pipes, y for
    ''' vertical ones) and can be negative or past the far edge while it enters or leaves. The key
    ''' is its unique number within myColl.
    ''' </summary>
    Private Class Marker
        Public Pos As Long
        Public key As Long
    End Class

#Region " License Section "

    ''' <summary>
    ''' bLoaded is set before the DesignMode exit, so the pipe is also drawn in the designer.
    ''' Outside the designer ParentForm is used without a check, so the control must be on a form
    ''' when it loads. The Closed hook is what stops the timer.
    ''' </summary>
    Private Sub PipeControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bLoaded = True
        If DesignMode Then Exit Sub
        ' Creating the license hooks its LicenseExpired event through the WithEvents field.
        myLicense = New License
        ' The handler is added once for each Load of this control, and its only job is to stop the
        ' timer.
        AddHandler ParentForm.Closed, AddressOf ParentForm_Closed
    End Sub

    ''' <summary>
    ''' Marker positions and spacing depend on the pipe's thickness and length. Emptying the
    ''' collection makes the next animated tick seed afresh for the new size. The Angle setter and
    ''' the snapping methods both change Width or Height, so they reach this handler as well.
    ''' </summary>
    Private Sub PipeControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        While myColl.Count > 0
            myColl.Remove(1)
        End While
    End Sub

    ''' <summary>
    ''' Only the type string "DEMO", compared after trimming and upper-casing, causes the expired
    ''' state, and never in the designer. Any other type string is ignored here.
    ''' </summary>
    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        If UCase(Trim(lType)) = "DEMO" And Not DesignMode Then
            bExpired = True
        End If
    End Sub

    ''' <summary>
    ''' Releases the license when the control is disposed. Any exception from the call is swallowed.
    ''' </summary>
    Private Sub PipeControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            myLicense.Dispose()
        Catch myException As System.Exception
        End Try
    End Sub

#End Region

#Region " Hidden Properties "

    ''' <summary>
    ''' These overrides and redeclarations hide scrolling, layout and drop members from the
    ''' Properties window. Each getter has no body and so returns the type's default (False, 0, None
    ''' or an empty Size), and each setter discards its value.
    ''' </summary>
    <Browsable(False)> Overrides Property AutoScroll() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    <Browsable(False)> Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get
        End Get
        Set(ByVal Value As System.Windows.Forms.RightToLeft)
        End Set
    End Property

    ''' <summary>
    ''' Because the getter always returns the default AnchorStyles value and the setter ignores its
    ''' input, this property never changes the control's anchoring, in code or in the designer.
    ''' </summary>
    <Browsable(False)> Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
        Get
        End Get
        Set(ByVal Value As System.Windows.Forms.AnchorStyles)
        End Set
    End Property

    <Browsable(False)> Overrides Property AllowDrop() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The empty override means the base scrollbar adjustment never runs for this control.
    ''' </summary>
    <Browsable(False)> Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)
    End Sub

    ''' <summary>
    ''' Declared without Overrides, so this hides the base member only where the object is typed as
    ''' PipeControl; code that goes through the base type still reaches the original property.
    ''' </summary>
    <Browsable(False)> Public Property AutoScrollMargin() As System.Drawing.Size
        Get
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property

    <Browsable(False)> Public Property AutoScrollMinSize() As System.Drawing.Size
        Get
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property


#End Region


#Region " internal methods "
    ''' <summary>
    ''' Snaps the pipe to an overlapping PipeJoint. The pipe's thickness is set from the joint's
    ''' size and its Style, and the pipe is then placed against the joint's side chosen by the
    ''' joint's Angle. If the bounding rectangles do not overlap, the method does nothing. Setting
    ''' Height or Width here raises Resize and clears the markers, and setting Left or Top raises
    ''' LocationChanged again.
    ''' </summary>
    Private Sub iPipeJoint(ByVal myControl As Control)
        Try
            Dim MyCTL As New Rectangle(Left, Top, Width, Height)
            Dim FrmCTL As New Rectangle(myControl.Left, myControl.Top, myControl.Width, myControl.Height)
            ' Both rectangles are in the parent's client coordinates, so the overlap test only
            ' makes sense when the pipe and the joint share the same container.
            If MyCTL.IntersectsWith(FrmCTL) Then
                ' Relies on an implicit narrowing cast. A control that is not a PipeJoint throws
                ' here, and the outer Catch ends the method without moving the pipe.
                Dim myPipeJoint As PipeJoint = myControl
                Select Case Angle
                    Case PipeAngles.Angle0, PipeAngles.Angle180
                        ' For a horizontal pipe, joint angles 90 and 180 put the pipe against the
                        ' joint's right edge, with one pixel of overlap, and 0 and 270 put it
                        ' against the left edge. Angles 90 and 0 align it with the lower part of
                        ' the joint, and 180 and 270 with the upper part.
                        If myPipeJoint.Angle = PipeJointAngles.Angle90 Then
                            If myPipeJoint.Style = PipeJointStyles.Large Then
                                ' A Large joint takes a thinner pipe relative to its own size. For
                                ' a joint 110 high, Large gives a pipe 50 high, and Top becomes
                                ' the joint's Top plus 61 (110 / 1.8, rounded by CInt). A smaller
                                ' style gives a pipe 73 high, with Top at the joint's Top plus 37.
                                Height = CInt(myPipeJoint.Height / 2.2)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width - 1)
                                Top = CInt(myPipeJoint.Top + myPipeJoint.Height / 1.8)
                            Else
                                Height = CInt(myPipeJoint.Height / 1.5)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width - 1)
                                Top = CInt(myPipeJoint.Top + myPipeJoint.Height / 3)
                            End If
                        ElseIf myPipeJoint.Angle = PipeJointAngles.Angle270 Then
                            If myPipeJoint.Style = PipeJointStyles.Large Then
                                Height = CInt(myPipeJoint.Height / 2.2)
                                Left = CInt(myPipeJoint.Left - Width)
                                ' Height was reassigned just above, so this offset uses the new
                                ' thickness. For a new height of 50, Top becomes the joint's Top
                                ' plus 5.
                                Top = CInt(myPipeJoint.Top + Height * 0.1)
                            Else
                                Height = CInt(myPipeJoint.Height / 1.5)
                                Left = CInt(myPipeJoint.Left - Width)
                                Top = CInt(myPipeJoint.Top + Height * 0.1)
                            End If
                        ElseIf myPipeJoint.Angle = PipeJointAngles.Angle0 Then
                            If myPipeJoint.Style = PipeJointStyles.Large Then
                                Height = CInt(myPipeJoint.Height / 2.2)
                                Left = CInt(myPipeJoint.Left - Width)
                                Top = CInt(myPipeJoint.Top + myPipeJoint.Height / 1.8)
                            Else
                                Height = CInt(myPipeJoint.Height / 1.5)
                                Left = CInt(myPipeJoint.Left - Width)
                                Top = CInt(myPipeJoint.Top + myPipeJoint.Height / 3)
                            End If
                        ElseIf myPipeJoint.Angle = PipeJointAngles.Angle180 Then
                            If myPipeJoint.Style = PipeJointStyles.Large Then
                                Height = CInt(myPipeJoint.Height / 2.2)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width - 1)
                                Top = CInt(myPipeJoint.Top + Height * 0.1)
                            Else
                                Height = CInt(myPipeJoint.Height / 1.5)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width - 1)
                                Top = CInt(myPipeJoint.Top + Height * 0.1)
                            End If
                        End If
                    ' For a vertical pipe, joint angles 270 and 180 put the pipe below the joint
                    ' and 0 and 90 above it. Angles 270 and 0 align it with the right part of the
                    ' joint, and 90 and 180 with the left part.
                    Case PipeAngles.Angle270, PipeAngles.Angle90
                        If myPipeJoint.Angle = PipeJointAngles.Angle270 Then
                            If myPipeJoint.Style = PipeJointStyles.Large Then
                                ' For a Large joint 110 wide, the pipe becomes 50 wide, and Left
                                ' becomes the joint's Left plus 61. Top uses the pipe's unchanged
                                ' Height, so the pipe butts exactly against the joint's bottom
                                ' edge.
                                Width = CInt(myPipeJoint.Width / 2.2)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width / 1.8)
                                Top = CInt(myPipeJoint.Top + myPipeJoint.Height)
                            Else
                                Width = CInt(myPipeJoint.Width / 1.4)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width / 3.5)
                                Top = CInt(myPipeJoint.Top + myPipeJoint.Height)
                            End If
                        ElseIf myPipeJoint.Angle = PipeJointAngles.Angle0 Then
                            If myPipeJoint.Style = PipeJointStyles.Large Then
                                Width = CInt(myPipeJoint.Width / 2.2)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width / 1.8)
                                Top = CInt(myPipeJoint.Top - Height)
                            Else
                                Width = CInt(myPipeJoint.Width / 1.4)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width / 3.5)
                                Top = CInt(myPipeJoint.Top - Height)
                            End If
                        ElseIf myPipeJoint.Angle = PipeJointAngles.Angle90 Then
                            If myPipeJoint.Style = PipeJointStyles.Large Then
                                Width = CInt(myPipeJoint.Width / 2.2)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width * 0.02)
                                Top = CInt(myPipeJoint.Top - Height)
                            Else
                                Width = CInt(myPipeJoint.Width / 1.4)
                                ' Width was reassigned on the line above, so the inset is a tenth
                                ' of the new pipe width, not of the joint's.
                                Left = CInt(myPipeJoint.Left + Width * 0.1)
                                Top = CInt(myPipeJoint.Top - Height)
                            End If
                        ElseIf myPipeJoint.Angle = PipeJointAngles.Angle180 Then
                            If myPipeJoint.Style = PipeJointStyles.Large Then
                                Width = CInt(myPipeJoint.Width / 2.2)
                                Left = CInt(myPipeJoint.Left + myPipeJoint.Width * 0.02)
                                Top = CInt(myPipeJoint.Top + myPipeJoint.Height)
                            Else
                                Width = CInt(myPipeJoint.Width / 1.4)
                                Left = CInt(myPipeJoint.Left + Width * 0.1)
                                Top = CInt(myPipeJoint.Top + myPipeJoint.Height)
                            End If
                        End If

                End Select
            End If
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' Picks the snap routine from the split's Style. A style with no matching Case leaves the pipe
    ''' where it is, and a failed cast to PipeSplit is swallowed by the Catch.
    ''' </summary>
    Private Sub iPipeSplit(ByVal myControl As Control)
        Try
            Dim myPipeSplit As PipeSplit = myControl
            Select Case myPipeSplit.Style
                Case PipeSplitStyles.TJunction
                    TJoint(myControl)
                Case PipeSplitStyles.TwoWay
                    TwoWay(myControl)
                Case PipeSplitStyles.DiverterValve
                    Diverter(myControl)
                Case PipeSplitStyles.ThreeWay
                    ThreeWay(myControl)
            End Select
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Three-outlet split: the pipe becomes a quarter of the split's thickness and is placed either
    ''' at the single inlet or at one of three outlets, depending on where the pipe's centre lies
    ''' relative to the split's centre. A horizontal pipe is only handled for split angles 0 and
    ''' 180, and a vertical one only for 270 and 90.
    ''' </summary>
    Private Sub ThreeWay(ByVal myControl As Control)
        Try
            Dim MyCTL As New Rectangle(Left, Top, Width, Height)
            Dim FrmCTL As New Rectangle(myControl.Left, myControl.Top, myControl.Width, myControl.Height)
            ' Divisor from the split's size to the pipe's thickness. A split 120 high gives a
            ' horizontal pipe 30 high.
            Dim lDca As Double = 4
            If MyCTL.IntersectsWith(FrmCTL) Then
                Dim myPipeSplit As PipeSplit = myControl
                Select Case Angle
                    Case PipeAngles.Angle0, PipeAngles.Angle180
                        If myPipeSplit.Angle = PipeSplitAngles.Angle0 Then
                            ' A pipe whose centre lies left of the split's centre goes to the
                            ' inlet on the left edge. Otherwise it goes to the right edge, where
                            ' the outlet is chosen by the pipe's current vertical centre before it
                            ' is resized.
                            If Left + Width / 2 < myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left - Width)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height * 0.37)
                            Else
                                ' The outlet bands are a third of the split's height either side
                                ' of its centre. For a split with Top 0 and Height 120, a pipe
                                ' centre below 100 goes to the bottom outlet (Height 30, Top 90),
                                ' one above 20 goes to the top outlet (Top 3), and anything
                                ' between is centred at Top 45.
                                If Top + Height / 2 > myPipeSplit.Top + myPipeSplit.Height / 2 + myPipeSplit.Height / 3 Then
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height - Height * 1)
                                ElseIf Top + Height / 2 < myPipeSplit.Top + myPipeSplit.Height / 2 - myPipeSplit.Height / 3 Then
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                    Top = CInt(myPipeSplit.Top + Height * 0.1)
                                Else
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height / 2 - Height / 2)
                                End If
                            End If
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle180 Then
                            ' Mirror of the Angle0 case: the inlet is on the right edge and the
                            ' three outlets are on the left.
                            If Left + Width / 2 > myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height * 0.4)
                            Else
                                If Top + Height / 2 > myPipeSplit.Top + myPipeSplit.Height / 2 + myPipeSplit.Height / 3 Then
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left - Width)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height - Height * 1.1)
                                ElseIf Top + Height / 2 < myPipeSplit.Top + myPipeSplit.Height / 2 - myPipeSplit.Height / 3 Then
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left - Width)
                                    Top = CInt(myPipeSplit.Top + Height * 0.1)
                                Else
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left - Width)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height / 2 - Height / 2)
                                End If
                            End If
                        End If
                    Case PipeAngles.Angle270, PipeAngles.Angle90
                        If myPipeSplit.Angle = PipeSplitAngles.Angle270 Then
                            ' For a vertical pipe on a 270 split, a pipe centre below the split's
                            ' centre snaps to the single opening on the bottom edge. Otherwise it
                            ' goes above the split, to the left, middle or right outlet using the
                            ' same one-third bands across the width.
                            If Top + Height / 2 > myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 2.7)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                            Else
                                If Left + Width / 2 < myPipeSplit.Left + myPipeSplit.Width / 2 - myPipeSplit.Width / 3 Then
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + Width * 0.1)
                                    Top = CInt(myPipeSplit.Top - Height)
                                ElseIf Left + Width / 2 > myPipeSplit.Left + myPipeSplit.Width / 2 + myPipeSplit.Width / 3 Then
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width * 0.73)
                                    Top = CInt(myPipeSplit.Top - Height)
                                Else
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 2 - Width / 2)
                                    Top = CInt(myPipeSplit.Top - Height)
                                End If
                            End If
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle90 Then
                            ' The 90 split is the vertical mirror: the single opening is on the
                            ' top edge and the three outlets are along the bottom.
                            If Top + Height / 2 < myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 2.5)
                                Top = CInt(myPipeSplit.Top - Height)
                            Else
                                If Left + Width / 2 > myPipeSplit.Left + myPipeSplit.Width / 2 + myPipeSplit.Width / 3 Then
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width * 0.75)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                                ElseIf Left + Width / 2 < myPipeSplit.Left + myPipeSplit.Width / 2 - myPipeSplit.Width / 3 Then
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + Width * 0.1)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                                Else
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 2 - Width / 2 * 0.8)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                                End If
                            End If
                        End If
                End Select
            End If
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' T-junction: the pipe becomes the split's size divided by 2.2 and is placed on one of the T's
    ''' arms. For splits at angles 0 and 180 each pipe orientation has one fixed spot, and for the
    ''' other two angles the side is chosen by comparing centres.
    ''' </summary>
    Private Sub TJoint(ByVal myControl As Control)
        Try
            Dim MyCTL As New Rectangle(Left, Top, Width, Height)
            Dim FrmCTL As New Rectangle(myControl.Left, myControl.Top, myControl.Width, myControl.Height)
            Dim lDca As Double = 2.2
            If MyCTL.IntersectsWith(FrmCTL) Then
                Dim myPipeSplit As PipeSplit = myControl
                Select Case Angle
                    Case PipeAngles.Angle0, PipeAngles.Angle180
                        ' Horizontal pipe on a 0 split: for a split 110 high the pipe becomes 50
                        ' high, butted against the left edge, with Top at the split's Top plus 31
                        ' (50 × 0.62). The 180 split does the same on the right edge.
                        If myPipeSplit.Angle = PipeSplitAngles.Angle0 Then
                            Height = CInt(myPipeSplit.Height / lDca)
                            Left = CInt(myPipeSplit.Left - Width)
                            Top = CInt(myPipeSplit.Top + Height * 0.62)
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle180 Then
                            Height = CInt(myPipeSplit.Height / lDca)
                            Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                            Top = CInt(myPipeSplit.Top + Height * 0.62)
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle90 Then
                            ' For a 90 or 270 split, the pipe goes to whichever side its centre is
                            ' already on, left or right of the split's centre, at a height offset
                            ' scaled from the new thickness.
                            If Left + Width / 2 > myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                Top = CInt(myPipeSplit.Top + Height * 1.1)
                            Else
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left - Width)
                                Top = CInt(myPipeSplit.Top + Height * 1.1)
                            End If
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle270 Then
                            If Left + Width / 2 > myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                Top = CInt(myPipeSplit.Top + Height * 0.1)
                            Else
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left - Width)
                                Top = CInt(myPipeSplit.Top + Height * 0.1)
                            End If
                        End If
                    ' Vertical pipe: a 270 split takes it below, a quarter of the way across, and
                    ' a 90 split takes it above, at Width / 3.3. Because Width is reassigned
                    ' before the 90 branch computes Top, that branch uses the unchanged Height.
                    Case PipeAngles.Angle270, PipeAngles.Angle90
                        If myPipeSplit.Angle = PipeSplitAngles.Angle270 Then
                            Width = CInt(myPipeSplit.Width / lDca)
                            Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 4)
                            Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle90 Then
                            Width = CInt(myPipeSplit.Width / lDca)
                            Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 3.3)
                            Top = CInt(myPipeSplit.Top - Height)
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle0 Then
                            ' For 0 and 180 splits, a pipe whose centre lies above the split's
                            ' centre butts against the top edge and otherwise against the bottom
                            ' edge. Only the horizontal offset differs between the two angles.
                            If Top + Height / 2 < myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 2)
                                Top = CInt(myPipeSplit.Top - Height)
                            Else
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 2)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                            End If
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle180 Then
                            If Top + Height / 2 < myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width * 0.05)
                                Top = CInt(myPipeSplit.Top - Height)
                            Else
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width * 0.05)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                            End If
                        End If
                End Select
            End If
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' Two-outlet split: the pipe becomes a quarter of the split's thickness and goes either to the
    ''' single inlet or to one of two outlets. The choice is made by simple comparisons of the
    ''' centres, with no middle band.
    ''' </summary>
    Private Sub TwoWay(ByVal myControl As Control)
        Try
            Dim MyCTL As New Rectangle(Left, Top, Width, Height)
            Dim FrmCTL As New Rectangle(myControl.Left, myControl.Top, myControl.Width, myControl.Height)
            Dim lDca As Double = 4
            If MyCTL.IntersectsWith(FrmCTL) Then
                Dim myPipeSplit As PipeSplit = myControl
                Select Case Angle
                    Case PipeAngles.Angle0, PipeAngles.Angle180
                        If myPipeSplit.Angle = PipeSplitAngles.Angle0 Then
                            ' For a split 120 high at angle 0, a pipe centred left of the split's
                            ' centre gets Height 30 and Top at the split's Top plus 55 (120 /
                            ' 2.2). A pipe further right goes to the right edge, at the lower
                            ' outlet (Top plus 87) or the upper one (Top plus 12), depending on
                            ' its current vertical centre.
                            If Left + Width / 2 < myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left - Width)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height / 2.2)
                            Else
                                If Top + Height / 2 > myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height - Height * 1.1)
                                Else
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                    Top = CInt(myPipeSplit.Top + Height * 0.4)
                                End If
                            End If
                        ElseIf (myPipeSplit.Angle = PipeSplitAngles.Angle180) Then
                            ' Mirror for angle 180: the inlet is on the right edge, and the lower
                            ' and upper outlets are on the left edge, with their own offsets.
                            If Left + Width / 2 > myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height * 0.32)
                            Else
                                If Top + Height / 2 > myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left - Width)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height - Height * 1.3)
                                Else
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left - Width)
                                    Top = CInt(myPipeSplit.Top + Height * 0.1)
                                End If
                            End If
                        End If
                    Case PipeAngles.Angle270, PipeAngles.Angle90
                        ' Vertical pipe on a 270 split: a centre below the split's centre snaps to
                        ' the bottom opening. Otherwise the pipe goes above the split, to the left
                        ' or right outlet depending on its horizontal centre. The left outlet's
                        ' inset is scaled from the new pipe width.
                        If myPipeSplit.Angle = PipeSplitAngles.Angle270 Then
                            If Top + Height / 2 > myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 2.3)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                            Else
                                If Left + Width / 2 < myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + Width * 0.3)
                                    Top = CInt(myPipeSplit.Top - Height)
                                Else
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width * 0.73)
                                    Top = CInt(myPipeSplit.Top - Height)
                                End If
                            End If
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle90 Then
                            ' Vertical pipe on a 90 split: a centre above the split's centre snaps
                            ' to the top opening. Otherwise the pipe goes below, to the right or
                            ' left outlet.
                            If Top + Height / 2 < myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width / 3)
                                Top = CInt(myPipeSplit.Top - Height)
                            Else
                                If Left + Width / 2 > myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width * 0.68)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                                Else
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + Width * 0.1)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                                End If
                            End If
                        End If
                End Select
            End If
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' Diverter valve: same two-outlet choice as TwoWay, but the pipe becomes the split's size
    ''' divided by 2.8, and both outlets and the inlet use offsets scaled from the new pipe
    ''' thickness.
    ''' </summary>
    Private Sub Diverter(ByVal myControl As Control)
        Try
            Dim MyCTL As New Rectangle(Left, Top, Width, Height)
            Dim FrmCTL As New Rectangle(myControl.Left, myControl.Top, myControl.Width, myControl.Height)
            ' For a split 140 high, a horizontal pipe becomes 50 high. The lower positions use Top
            ' = split bottom - 55 (50 × 1.1) and the upper ones Top = split Top + 5.
            Dim lDca As Double = 2.8
            If MyCTL.IntersectsWith(FrmCTL) Then
                Dim myPipeSplit As PipeSplit = myControl
                Select Case Angle
                    Case PipeAngles.Angle0, PipeAngles.Angle180
                        If myPipeSplit.Angle = PipeSplitAngles.Angle0 Then
                            ' At angle 0 the inlet on the left edge is aligned low on the split,
                            ' at the same height as the lower outlet on the right edge.
                            If Left + Width / 2 < myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left - Width)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height - Height * 1.1)
                            Else
                                If Top + Height / 2 > myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height - Height * 1.1)
                                Else
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                    Top = CInt(myPipeSplit.Top + Height * 0.1)
                                End If
                            End If
                        ElseIf (myPipeSplit.Angle = PipeSplitAngles.Angle180) Then
                            If Left + Width / 2 > myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                Height = CInt(myPipeSplit.Height / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width)
                                Top = CInt(myPipeSplit.Top + Height * 0.1)
                            Else
                                If Top + Height / 2 > myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left - Width)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height - Height * 1.1)
                                Else
                                    Height = CInt(myPipeSplit.Height / lDca)
                                    Left = CInt(myPipeSplit.Left - Width)
                                    Top = CInt(myPipeSplit.Top + Height * 0.1)
                                End If
                            End If
                        End If
                    Case PipeAngles.Angle270, PipeAngles.Angle90
                        ' For a vertical pipe, a centre past the split's centre along the pipe's
                        ' axis snaps to the single opening. Otherwise the pipe goes to the left or
                        ' right outlet on the opposite edge, with Left either 0.6 of the split's
                        ' width in or a fraction of the new pipe width in.
                        If myPipeSplit.Angle = PipeSplitAngles.Angle270 Then
                            If Top + Height / 2 > myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + myPipeSplit.Width * 0.6)
                                Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                            Else
                                If Left + Width / 2 < myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + Width * 0.15)
                                    Top = CInt(myPipeSplit.Top - Height)
                                Else
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width * 0.6)
                                    Top = CInt(myPipeSplit.Top - Height)
                                End If
                            End If
                        ElseIf myPipeSplit.Angle = PipeSplitAngles.Angle90 Then
                            If Top + Height / 2 < myPipeSplit.Top + myPipeSplit.Height / 2 Then
                                Width = CInt(myPipeSplit.Width / lDca)
                                Left = CInt(myPipeSplit.Left + Width * 0.1)
                                Top = CInt(myPipeSplit.Top - Height)
                            Else
                                If Left + Width / 2 > myPipeSplit.Left + myPipeSplit.Width / 2 Then
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + myPipeSplit.Width * 0.6)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                                Else
                                    Width = CInt(myPipeSplit.Width / lDca)
                                    Left = CInt(myPipeSplit.Left + Width * 0.1)
                                    Top = CInt(myPipeSplit.Top + myPipeSplit.Height)
                                End If
                            End If
                        End If

                End Select
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Both steps are needed: the timer is switched off, and bDisposed stops the tick from
    ''' switching it back on at its end. It runs once the form has closed, so a cancelled close
    ''' leaves the animation running.
    ''' </summary>
    Private Sub ParentForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            tmrUpdate.Enabled = False
            bDisposed = True
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs the magnet snap whenever the control moves. The snap routines set Left and Top
    ''' themselves, which raises this event again while the loop is still running, so a counter
    ''' limits how many passes run close together.
    ''' </summary>
    Private Sub PipeControl_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        Static lTimer As Long
        Static iCount As Integer
        Try
            ' Now.Ticks counts 100-nanosecond units, so 5000000 opens a half-second window. The
            ' first move after a window expires starts a new window with a count of 0, and each
            ' further move inside it adds one.
            If lTimer < Now.Ticks Then
                lTimer = Now.Ticks + 5000000
                iCount = 0
            Else
                iCount += 1
            End If
            Try
                ' Snapping runs while the count is below 5: the first move and the next four moves
                ' within the same half second, including the nested moves caused by the snapping
                ' itself. Any further moves in that window are left alone.
                If bMagnet And iCount < 5 Then
                    Dim X As Control
                    ' Only the parent form's direct child controls are scanned, so a joint or
                    ' split inside a panel or another container is never found. ParentForm must be
                    ' set here, otherwise the inner Catch ends the scan.
                    For Each X In Me.ParentForm.Controls
                        ' The type is found by a case-insensitive substring search in ToString,
                        ' which for a Control starts with its type name. PIPEJOINT is tested
                        ' first, so a control matching both names is treated as a joint.
                        If InStr(UCase(X.ToString), "PIPEJOINT") > 0 Then
                            iPipeJoint(X)
                        ElseIf InStr(UCase(X.ToString), "PIPESPLIT") > 0 Then
                            iPipeSplit(X)
                        End If
                    Next
                End If
            Catch
            End Try
        Catch
        End Try
    End Sub
#End Region

End Class
