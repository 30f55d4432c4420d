''' <summary>
''' Groups two child universe-setting controls under one area number: "Univ1" members forward to
''' UnivSettingCtrl_0 and "Univ2" members to UnivSettingCtrl_1. Assigning AreaId pushes the id into
''' both children. Only setAreaId and Load redraw the area label.
''' </summary>
Public Class AreaSettingControl

#Region "プロパティ"
    Private _area_id As Integer
    Public Property AreaId() As Integer
        Get
            Return _area_id
        End Get
        Set(ByVal value As Integer)
            _area_id = value
            ' Each assignment passes the id to both children, but the label is left as it was.
            UnivSettingCtrl_0.setAreaId(_area_id)
            UnivSettingCtrl_1.setAreaId(_area_id)
        End Set
    End Property
#End Region

#Region "イベント"

    Private Sub AreaSettingControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If no id was assigned before load, this shows the Integer default 0.
        updateAreaLabel()
    End Sub

#End Region

#Region "関数"

    Public Sub setAreaId(ByVal num As Integer)
        AreaId = num
        ' Needed because the property setter does not redraw the label.
        updateAreaLabel()
    End Sub

#End Region

#Region "サブルーチン"

    Public Sub updateAreaLabel()
        ' For example, AreaId 3 gives "エリア3".
        AreaLabel.Text = "エリア" & AreaId
    End Sub

    Public Function getUniv1Enabled() As Boolean
        Return UnivSettingCtrl_0.getUnivEnabled
    End Function

    Public Function getUniv2Enabled() As Boolean
        Return UnivSettingCtrl_1.getUnivEnabled
    End Function

    Public Function getUniv1StartAddress() As Integer
        Return UnivSettingCtrl_0.getStartAddress
    End Function

    Public Function getUniv1EndAddress() As Integer
        Return UnivSettingCtrl_0.getEndAddress
    End Function

    Public Function getUniv2StartAddress() As Integer
        Return UnivSettingCtrl_1.getStartAddress
    End Function

    Public Function getUniv2EndAddress() As Integer
        Return UnivSettingCtrl_1.getEndAddress
    End Function

    Public Sub setUniv1Enabled(ByVal flag As Boolean)
        UnivSettingCtrl_0.setEnabled(flag)
    End Sub

    Public Sub setUniv2Enabled(ByVal flag As Boolean)
        UnivSettingCtrl_1.setEnabled(flag)
    End Sub

    Public Sub setUniv1Address(ByVal s As Integer, ByVal e As Integer)
        ' Start is written before end, and no ordering check on s and e is made here.
        UnivSettingCtrl_0.setStartAddress(s)
        UnivSettingCtrl_0.setEndAddress(e)
    End Sub

    Public Sub setUniv2Address(ByVal s As Integer, ByVal e As Integer)
        UnivSettingCtrl_1.setStartAddress(s)
        UnivSettingCtrl_1.setEndAddress(e)
    End Sub

    Public Function isEnabled() As Boolean
        ' Non-short-circuit Or calls both children and is true when either universe is enabled.
        Return (UnivSettingCtrl_0.getUnivEnabled() Or UnivSettingCtrl_1.getUnivEnabled())
    End Function

    Public Sub initParam()
        ' Area id and label are not reset here.
        UnivSettingCtrl_0.initParam()
        UnivSettingCtrl_1.initParam()
    End Sub

#End Region

End Class
