' View model for a color editor that holds one color both as A, R, G, B bytes and as H, S, V
' values, plus percent forms of S and V. Setting R, G or B recomputes H, S and V through
' ColorFunction, and setting H, S or V recomputes R, G and B, while HsvFlag keeps each conversion
' from starting the opposite one. The H, S, V and percent setters record range messages in Errors,
' which bindings read through IDataErrorInfo.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Media

Public Class EditColorParameter
    Implements INotifyPropertyChanged
    Implements IDataErrorInfo

    ' プロパティ変更通知
    Public Event PropertyChanged As PropertyChangedEventHandler _
                  Implements INotifyPropertyChanged.PropertyChanged

    ' プロパティ変更通知
    Protected Sub RaisePropertyChanged(<CallerMemberName> Optional PropertyName As String = "")
        ' CallerMemberName fills in the calling property's name when none is passed.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    '--------------------------------------
    ' RGB値を操作
    '--------------------------------------

    ' Aの値
    Private _A As Byte
    Public Property A As Byte
        Get
            Return _A
        End Get
        Set
            ' Equal values raise nothing and start no conversion.
            If _A <> Value Then
                _A = Value
                RaisePropertyChanged("Brush")
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ' Rの値
    Private _R As Byte
    Public Property R As Byte
        Get
            Return _R
        End Get
        Set
            If _R <> Value Then
                _R = Value
                RaisePropertyChanged("Brush")
                RaisePropertyChanged()
                ' A is not part of HSV, so only R, G and B start a conversion.
                Call RGB2HSV()
            End If
        End Set
    End Property

    ' Gの値
    Private _G As Byte
    Public Property G As Byte
        Get
            Return _G
        End Get
        Set
            If _G <> Value Then
                _G = Value
                RaisePropertyChanged("Brush")
                RaisePropertyChanged()
                Call RGB2HSV()
            End If
        End Set
    End Property

    ' Bの値
    Private _B As Byte
    Public Property B As Byte
        Get
            Return _B
        End Get
        Set
            If _B <> Value Then
                _B = Value
                RaisePropertyChanged("Brush")
                RaisePropertyChanged()
                Call RGB2HSV()
            End If
        End Set
    End Property

    ' 描画ブラシ(A, R, G, B の色)
    ' Each channel raises Brush before its own notification: that notification moves the slider,
    ' whose ValueChanged handler reads the brush at once.
    Public ReadOnly Property Brush As SolidColorBrush
        Get
            Return New SolidColorBrush(Color.FromArgb(A, R, G, B))
        End Get
    End Property

    '--------------------------------------
    ' HSVモデルに変換
    '--------------------------------------

    ' 色相(0.0-360.0)
    Private _H As Single
    Public Property H As Single
        Get
            Return _H
        End Get
        Set
            If _H <> Value Then
                _H = Value
                ' An out-of-range value is still stored and converted; only the message flags it.
                Errors("H") = If(Value < 0 OrElse Value > 360.0F,
                                 "0.0～360.0の範囲で入力してください。", Nothing)
                RaisePropertyChanged()
                Call HSV2RGB()
            End If
        End Set
    End Property

    ' 彩度(0.0-1.0)
    Private _S As Single
    Public Property S As Single
        Get
            Return _S
        End Get
        Set
            If _S <> Value Then
                _S = Value
                Errors("S") = If(Value < 0 OrElse Value > 1.0F,
                                 "0.0～1.0の範囲で入力してください。", Nothing)
                If Errors("S") Is Nothing Then Errors("S100") = Nothing
                RaisePropertyChanged()
                ' S100 is derived from S and raises no notification of its own, so S raises it
                ' here.
                RaisePropertyChanged("S100")
                Call HSV2RGB()
            End If
        End Set
    End Property

    ' 明度(0.0-1.0)
    Private _V As Single
    Public Property V As Single
        Get
            Return _V
        End Get
        Set
            If _V <> Value Then
                _V = Value
                Errors("V") = If(Value < 0 OrElse Value > 1.0F,
                                 "0.0～1.0の範囲で入力してください。", Nothing)
                If Errors("V") Is Nothing Then Errors("V100") = Nothing
                RaisePropertyChanged()
                RaisePropertyChanged("V100")
                Call HSV2RGB()
            End If
        End Set
    End Property

    ' 彩度(0-100)
    Public Property S100 As Single
        Get
            Return S * 100
        End Get
        Set
            ' The percent box keeps its own error key, and this is set before S changes, so the
            ' text is ready when S raises its notifications. A valid S from the S or RGB path
            ' clears it.
            Errors("S100") = If(Value < 0 OrElse Value > 100,
                                "0～100の範囲で入力してください。", Nothing)
            ' e.g. 50 sets S to 0.5; an S equal to the current one raises no notification.
            S = Value / 100
        End Set
    End Property

    ' 明度(0-100)
    Public Property V100 As Single
        Get
            Return V * 100
        End Get
        Set
            Errors("V100") = If(Value < 0 OrElse Value > 100,
                                "0～100の範囲で入力してください。", Nothing)
            V = Value / 100
        End Set
    End Property

    ' HSVフラグ(相互変換中フラグ)
    Private HsvFlag As Boolean

    ' RGB⇒HSVに変換
    Private Sub RGB2HSV()

        ' Example: setting R runs this with the flag up; writing H calls HSV2RGB, which sees the
        ' flag and returns, so a half-updated H, S, V never overwrites G and B.
        If Not HsvFlag Then
            HsvFlag = True
            Dim hsvData As Single() = ColorFunction.RgbToHsvConverter(R, G, B)
            ' Any gray (R = G = B) yields H 0, so a hue set earlier is lost once the color turns
            ' gray.
            H = hsvData(0)
            S = hsvData(1)
            V = hsvData(2)
            HsvFlag = False
        End If
    End Sub

    ' HSV⇒RGBに変換
    Private Sub HSV2RGB()
        If Not HsvFlag Then
            HsvFlag = True
            Dim rgbData As Byte() = ColorFunction.HsvToRgbConverter(H, S, V)
            R = rgbData(0)
            ' Each channel write raises its own and Brush notifications, but its RGB2HSV call
            ' returns at once because the flag is up.
            G = rgbData(1)
            B = rgbData(2)
            HsvFlag = False
        End If
    End Sub

    '--------------------------------------
    ' Error Detectioner
    '--------------------------------------
    Private Errors As Dictionary(Of String, String)

    Public ReadOnly Property [Error] As String _
                   Implements IDataErrorInfo.Error
        Get
            ' No object-level message; errors are reported per property only.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Item(columnName As String) As String _
                   Implements IDataErrorInfo.Item
        Get
            ' Keys are property names (H, S, V, S100, V100) and Nothing means valid; a name never
            ' written returns Nothing instead of throwing.
            If Not Errors.ContainsKey(columnName) Then Return Nothing
            Return Errors(columnName)
        End Get
    End Property

    '--------------------------------------
    ' 初期化
    '--------------------------------------

    ' コンストラクタ
    Sub New()
        HsvFlag = False

        ' Errors exists before SetColor so any setter it reaches can write messages. From the
        ' initial zeros, Black changes only A, so no conversion runs and H, S, V stay 0.
        Errors = New Dictionary(Of String, String)
        SetColor(Colors.Black)
    End Sub

    ' カラーを設定
    Public Sub SetColor(NewColor As Color)

        ' Each channel is set separately and each change runs its own conversion, so HSV passes
        ' through intermediate colors before matching the full color.
        A = NewColor.A
        R = NewColor.R
        G = NewColor.G
        B = NewColor.B
    End Sub
End Class
