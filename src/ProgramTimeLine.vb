' Holds the state of a designer-built timeline class. This state covers per-object view data
' (rectangles, start and end values, pie parameters), mouse grab and drag state, and a set of
' simulation fields for colors, loops and fixtures. Most collections are created empty as each
' instance is built. Object references such as runChaseObject, runRainbowObject and
' mouseHistoryObject stay Nothing until assigned. The constructor runs InitializeComponent first,
' then setCtrlMode(0), and then sets its starting flags and selection.
Partial Public Class ProgramTimeLine
    Private main As MainForm
    Private parrent As ProgramTimeLineSetting
    Public myId As Integer
    Public groupType As Integer
    Public anotherType As Integer
    Public myName As String
    Dim beforMousePointAngle As Double
    Public fContentsRender As Boolean
    Dim closeContextMenu As Boolean

    Dim graphAreaRect As Rectangle
    Dim beforGraphAreaRect As Rectangle

    Public colorObjectList As New List(Of Object)

    ''' <summary>
    ''' Each entry is itself a list of integers, so an empty outer list and an outer list that holds
    ''' empty inner lists are different states.
    ''' </summary>
    Public colorLoopList As New List(Of List(Of Integer))

    Private viewObjectRectList As New List(Of Rectangle)
    Private viewObjectIndexList As New List(Of Integer)
    Private viewObjectStartList As New List(Of Integer)
    Private viewObjectEndList As New List(Of Integer)
    Public viewObjectPieParamList As New List(Of PieParam)
    Private viewObjectTypeList As New List(Of Integer)

    Public selectObjectId As Integer

    Public fSort As Boolean

    Private mouseDownPoint As PointF
    Private mouseMovePoint As PointF
    Private grabObjectIdList As New List(Of Integer)
    Private grabTime As Integer
    Private grabTimeDouble As Double
    Public fDragging As Boolean
    Public rangeStart As Integer
    Public rangeEnd As Integer
    Public rangeObjectList As New List(Of Integer)

    Private grabObjectsLength As Integer

    Private grabObjectPercentageList As New List(Of Double)
    Private grabObjectFadePercentageList As New List(Of Double)
    Private grabEndTime As Boolean
    Private grabEndDir As Integer
    Private grabMoveNum As Double

    Public fSimulateCurrentObject As Boolean
    Public fSimulatePatternStart As Boolean
    Public simulateCurrentColor As Color

    Public simulateCurrentAnother As Integer
    Public simulateCurrentColorIndex As Integer
    Public simulateCurrentColorType As Integer
    Public simulateCurrentSubColorIndex As Integer
    Public simulateCurrentColorBitmap As Bitmap
    Public simulateLoopList As New List(Of List(Of Integer))
    Private simulatePlayedStartTime As Integer

    Private firstFadeColor As Color

    Dim fromOutside As Boolean
    Dim outsideStartIndexList As New List(Of Integer)
    Dim simulateBinary As New List(Of Byte)
    Dim fSimulateSend As Boolean
    Dim beforObjectIndexList As New List(Of Integer)
    Dim simulateLoopBaseLastObject As Object
    Public simulateLoopIndex As Integer
    Dim simulateTotalLength As Integer
    ''' <summary>
    ''' Created with New at construction, so this buffer is not Nothing when first read, unless
    ''' something reassigns it.
    ''' </summary>
    Dim simulateLoopObjectBuffer As New SimpleColorEffect

    Private drawLoopFadeColor As Color

    Private testCounter As Integer
    Private ms_width As Double
    Public num_punc As Integer
    Public parrentGraphScrollBarValue As Integer
    Public parrentGraphScrollBarMaxinum As Integer
    Public indexOfTimeLine As Integer
    Public indexOfTimeLineDouble As Double
    Private ctrlMode As Integer

    Private circleTime As Integer

    Private fForcingMouseUp As Boolean
    Private simulateMagnification As Double

    Public Sub New()
        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        setCtrlMode(0)

        testCounter = 0
        ' Boolean fields already start as False, so these two assignments restate the default.
        fSimulateCurrentObject = False
        fSimulatePatternStart = False
        ' Unlike the other Integer fields, which keep their default of 0, this one starts at -1.
        selectObjectId = -1
    End Sub

    ''' <summary>
    ''' New Point gives (0, 0), the same value the field would have by default.
    ''' </summary>
    Private beforMousePoint As New Point

    Private beforIndexOfTimeLine As Integer

    Dim preSelectObjectId As Integer
    Dim preSetToolTipStr As String
    Dim setToolTipStr As String

    Public fRunChase As Boolean
    Public fRunChaseEntity As Boolean
    Public runChaseObject As ChaseEffect

    Public fRunRainbow As Boolean
    Public fRunRainbowEntity As Boolean
    Public rainbowEntityEndTime As Integer
    Public runRainbowObject As RainbowEffect
    Public fChangeObjectLength As Boolean

    ''' <summary>
    ''' Two levels of nesting: one inner list of colors for each outer entry. The Another list below
    ''' has the same nesting but holds integers.
    ''' </summary>
    Public simulateFixtureFadeColorArrays As New List(Of List(Of Color))
    Public simulateFixtureFadeColorAnotherArrays As New List(Of List(Of Integer))

    Public simulateFixtureColors As New List(Of Color)
    Public simulateFixtureAnothers As New List(Of Integer)

    Public mouseHistoryObject As UnRedoObject
End Class
