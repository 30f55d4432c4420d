''' <summary>
''' Describes a named user effect preset with a type code, a name, a base color and an Another
''' value. New instances are type 4, white, with Another 0. The copy constructor and isEquals let
''' callers duplicate a preset and compare two presets by content.
''' </summary>
Public Class UserSimpleColorEffectBase

    Public Sub New()
        ObjectType = 4
        BaseColor = Color.White
        Another = 0
    End Sub

    Public Sub New(base As UserSimpleColorEffectBase)
        Me.New()
        effect_name = base.EffectName
        ' Rebuilding the color from R, G and B gives an opaque, unnamed color, which still matches
        ' the source under isEquals.
        Me.BaseColor = Color.FromArgb(base.BaseColor.R, base.BaseColor.G, base.BaseColor.B)
        Me.Another = base.Another
    End Sub

    ''' <summary>
    ''' Compares the type, the name, each color channel and Another rather than using Color
    ''' equality, so Color.White and Color.FromArgb(255, 255, 255) count as equal and alpha is
    ''' ignored. The receiver's EffectName must be set first, because Equals is called on it and the
    ''' default constructor leaves it unset.
    ''' </summary>
    Public Function isEquals(obj As UserSimpleColorEffectBase) As Boolean
        If ObjectType <> obj.ObjectType Then
            Return False
        End If
        If Not EffectName.Equals(obj.EffectName) Then
            Return False
        End If
        If BaseColor.R <> obj.BaseColor.R Then
            Return False
        End If
        If BaseColor.G <> obj.BaseColor.G Then
            Return False
        End If
        If BaseColor.B <> obj.BaseColor.B Then
            Return False
        End If
        If Another <> obj.Another Then
            Return False
        End If
        Return True
    End Function

#Region "プロパティ"
    Private object_type As Integer
    Public Property ObjectType() As Integer
        Get
            Return Me.object_type
        End Get
        Set(value As Integer)
            Me.object_type = value
        End Set
    End Property

    Private effect_name As String
    Public Property EffectName() As String
        Get
            Return Me.effect_name
        End Get
        Set(value As String)
            Me.effect_name = value
        End Set
    End Property

    Private base_color As Color
    Public Property BaseColor() As Color
        Get
            Return Me.base_color
        End Get
        Set(value As Color)
            Me.base_color = value
        End Set
    End Property

    Private another_num As Integer
    Public Property Another() As Integer
        Get
            Return Me.another_num
        End Get
        Set(value As Integer)
            Me.another_num = value
        End Set
    End Property
#End Region

End Class
