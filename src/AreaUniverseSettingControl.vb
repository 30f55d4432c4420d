''' <summary>
''' エリア設定の 1 ユニバース分: 有効/無効と開始・終了アドレス。AreaSettingControl が 2 つ持つ。
''' 画面のアドレスは 1～512、get/set のアドレスは 0 始まり (0～511)。
''' </summary>
Public Class AreaUniverseSettingControl

#Region "プロパティ"
    ''' <summary>
    ''' Backing value for UnivId. Its setter also relabels the checkbox, so assign through the
    ''' property rather than this field.
    ''' </summary>
    Private _univ_id As Integer
    Private _area_id As Integer

    ''' <summary>
    ''' Reads and writes the checkbox directly. A change in value raises CheckedChanged, which then
    ''' enables or disables both address boxes.
    ''' </summary>
    Public Property fEnabled() As Boolean
        Get
            Return UnivEnableCheckBox.Checked
        End Get
        Set(ByVal value As Boolean)
            UnivEnableCheckBox.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' 1 始まりのユニバース番号。チェックボックスの表示 "Univ#1" などになる。
    ''' </summary>
    Public Property UnivId() As Integer
        Get
            Return _univ_id
        End Get
        Set(ByVal value As Integer)
            _univ_id = value
            UnivEnableCheckBox.Text = "Univ#" & value
        End Set
    End Property
#End Region

#Region "イベント"

    ''' <summary>
    ''' Runs only when Checked actually changes, whether the user clicks or code sets it, so the
    ''' address boxes stay editable only while the universe is enabled.
    ''' </summary>
    Private Sub UnivEnableCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnivEnableCheckBox.CheckedChanged
        StartAddressNumericUpDown.Enabled = UnivEnableCheckBox.Checked
        EndAddressNumericUpDown.Enabled = UnivEnableCheckBox.Checked
    End Sub

#End Region

#Region "関数"

    Public Sub setAreaId(ByVal num As Integer)
        _area_id = num
    End Sub

    Public Function getUnivEnabled() As Boolean
        Return fEnabled
    End Function

    Public Sub setEnabled(ByVal flag As Boolean)
        fEnabled = flag
    End Sub

    Public Function getStartAddress() As Integer
        ' Turns the 1-based screen value into a 0-based address: a box showing 1 returns 0, and
        ' one showing 512 returns 511.
        Return CInt(StartAddressNumericUpDown.Value) - 1
    End Function

    Public Function getEndAddress() As Integer
        Return CInt(EndAddressNumericUpDown.Value) - 1
    End Function

    Public Sub setStartAddress(ByVal address As Integer)
        ' Adds 1 for display, so address 0 shows as 1. NumericUpDown throws
        ' ArgumentOutOfRangeException if the result is outside the box's Minimum to Maximum range.
        StartAddressNumericUpDown.Value = address + 1
    End Sub

    Public Sub setEndAddress(ByVal address As Integer)
        EndAddressNumericUpDown.Value = address + 1
    End Sub

    ''' <summary>
    ''' 無効、アドレスはユニバース全体 (1～512)。
    ''' </summary>
    Public Sub initParam()
        setEnabled(False)
        setStartAddress(0)
        setEndAddress(511)
    End Sub

#End Region

End Class
