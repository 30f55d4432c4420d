' Declares the form's designer-generated cleanup, its child controls and the fields that hold its
' editing, simulation and communication state. Dispose releases the designer's component container
' before the base form is disposed. The WithEvents controls let event handlers attach through
' Handles clauses. The plain fields hold per-instance state, and the Public ones can also be read
' and written from outside the form.
Option Explicit On
Imports System.IO.Ports
Imports System.Runtime.InteropServices.Marshal
Imports System.ComponentModel


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

    'Form を dispose するために、Windows フォーム デザイナによって使用されます。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure MyBase.Dispose still runs if releasing the components throws.
        Try
            ' Only an explicit Dispose (disposing True) releases managed components, and
            ' components stays Nothing when the designer created no container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods subscribe to these controls' events with Handles clauses, and the
    ''' subscription moves with the field whenever it is reassigned.
    ''' </summary>
    Friend WithEvents ChaseSelectPanel As LedColorPlayer.customPanel
    Friend WithEvents SwitchEffectPropertyControl As LedColorPlayer.SwitchEffectPropertyControl
    Friend WithEvents simulateWhiteLabel As System.Windows.Forms.Label
    Friend WithEvents ProjectChaseNumLabel As System.Windows.Forms.Label
    Friend WithEvents LoopSettingLabel As System.Windows.Forms.Label
    Friend WithEvents WaveSelectPanel As LedColorPlayer.customPanel
    Friend WithEvents RandomSelectPanel As LedColorPlayer.customPanel
    Friend WithEvents WaveEffectPropertyControl As LedColorPlayer.WaveEffectPropertyControl
    Friend WithEvents RandomEffectPropertyControl As LedColorPlayer.RandomEffectPropertyControl
    Friend WithEvents ProjectWaveNumLabel As System.Windows.Forms.Label
    Friend WithEvents ProjectRandomNumLabel As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label

    Private main As MainForm
    ''' <summary>
    ''' Like the other Boolean fields here, this starts as False until it is assigned.
    ''' </summary>
    Private fCancel As Boolean
    Private myPatternId As Integer
    Private grabColorPanel As customPanel
    Private grabItemPanel As customPanel
    Public ft As Font
    Private palette_icon As Image
    Private palette_bmp As Bitmap
    Private grabColor As Color
    Private isGrabEffect As Boolean
    Private setupLibraryItemSelectIndex As Integer
    Private setupLibraryItemGrabIndex As Integer
    Private setupCanvasItemGrabIndex As Integer
    Public timeline_start As Integer
    Public timeline_end As Integer
    Public timeline_len As Integer
    Public circleTime As Integer
    Private newObjectLength As Integer
    Private ms_width As Double
    ''' <summary>
    ''' System.Threading.Timer runs its callback on a thread-pool thread, so a callback that touches
    ''' controls must marshal the work back to the UI thread.
    ''' </summary>
    Public simulationTimer As System.Threading.Timer
    Public testSimulationTimer As FdsTimer
    Public isSimulate As Boolean
    Public simulate_A_point As Integer
    Public simulate_B_point As Integer
    ''' <summary>
    ''' Holds Nothing until an array is assigned, so it must be checked before it is indexed.
    ''' </summary>
    Public readData As Byte()
    Public simulateTotalCounter As Integer
    Public simulateDrawAdjust As Integer
    Public firstFadeColor As Color
    Public simulateCurrentColor As Color
    Public simulateCurrentAnother As Integer
    Public fSimulateRestart As Boolean
    Public fSimulateCommunication As Boolean
    Private fSimulateStartNoError As Boolean
    Public simulateCurrentColorIndex As Integer
    Public simulateCurrentColorBitmap As Bitmap
    Private userEffectSelectIndex As Integer
    Public simulateEndTime As Integer
    Public activeTimePatternButtonName As String
    Private isFormClosing As Boolean
    Public fInputpropertyCtrl As Boolean

    Private cmnWindow As CommunicationWindow
    Private ConnectErrorMessage As String

    ''' <summary>
    ''' These counts start at 0 when the form is created.
    ''' </summary>
    Private chaseEffectNum As Integer
    Private waveEffectNum As Integer
    Private randomEffectNum As Integer

    Public simulateMagnification As Double

    Public fRunUnRedo As Boolean

    Private uw_click_pnt As Integer

End Class
