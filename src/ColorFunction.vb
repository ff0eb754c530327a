' Static color helpers: RGB and HSV conversion, stripping a Brush or Color suffix from a resource
' name, packing ARGB integers, luma, inversion, complement, lightening, darkening and two kinds of
' blending. Each method works only on its arguments, so there is no shared state or call order.
Imports System.Runtime.InteropServices
Imports System.Windows.Media

Public Class ColorFunction
    '--------------------------------------
    ' 定数定義
    '--------------------------------------

    ' 名前サフィックス
    Public Const MARKER_BRUSH As String = "Brush"
    Public Const MARKER_BRUSHKEY As String = "BrushKey"
    Public Const MARKER_COLOR As String = "Color"
    Public Const MARKER_COLORKEY As String = "ColorKey"

    '--------------------------------------
    ' 色空間変換
    '--------------------------------------

    ' RGB ⇒ HSV
    Public Shared Function RgbToHsvConverter(R As Byte, G As Byte, B As Byte) As Single()
        ' Returns {H in degrees 0–360, S 0–1, V 0–1}; e.g. (255,128,0) has Max 255, Min 0 and Max
        ' = R, so H = 60*128/255 ≈ 30.1, S 1, V 1.
        Dim H As Single, S As Single, V As Single

        Dim Max As Integer = Math.Max(Math.Max(R, G), B)
        Dim Min As Integer = Math.Min(Math.Min(R, G), B)

        ' 色相
        If Max = Min Then
            H = 0
        ElseIf Max = R Then
            ' Widening to Integer keeps a negative Byte difference from overflowing.
            H = CSng(60 * ((CInt(G) - B) / (Max - Min)))
        ElseIf Max = G Then
            H = CSng(60 * ((CInt(B) - R) / (Max - Min) + 2))
        Else
            H = CSng(60 * ((CInt(R) - G) / (Max - Min) + 4))
        End If

        ' Only the red branch goes negative, when B > G: (255,0,128) gives about -30.1, moved to
        ' 329.9.
        If H < 0 Then H = H + 360.0F

        ' 彩度
        If Max = 0 Then
            S = 0
        Else
            S = CSng((Max - Min) / Max)
        End If

        ' 明度
        V = CSng(Max / 255)

        Return {H, S, V}
    End Function

    ' HSV ⇒ RGB
    Public Shared Function HsvToRgbConverter(H As Single, S As Single, V As Single) As Byte()
        ' S and V are clamped to 0–1, H is not. Example H 30, S 1, V 1: hi 0, f 0.5, p 0, t 0.5,
        ' so R 255, G CByte(127.5) = 128, B 0.
        Dim R As Single, G As Single, B As Single

        Dim hi As Integer
        Dim f As Single, p As Single, q As Single, t As Single
        Dim i As Integer

        ' 事前補正
        H = H / 60
        S = Math.Max(CSng(0), Math.Min(S, CSng(1)))
        V = Math.Max(CSng(0), Math.Min(V, CSng(1)))

        ' 分岐処理
        hi = CInt(Math.Floor(H))

        ' [0, 1]の範囲の色相の小数部(正数の時は整数)
        f = H - hi

        ' αを固定値と仮定
        p = V * (1.0F - S)

        ' Even sectors read only t and odd sectors read only q, so just the one needed is
        ' computed.
        If hi Mod 2 = 0 Then
            ' βを逆方向色相(偶数色相)基準の値と仮定
            t = V * (1.0F - (1.0F - f) * S)
        Else
            ' βを色相角度基準の値と仮定
            q = V * (1.0F - f * S)
        End If

        ' 各領域の色の取得
        i = hi Mod 6
        ' H of exactly 360 gives hi 6, which Mod 6 maps to sector 0 with f 0, the same as hue 0.
        Select Case i
            Case 0
                R = V
                G = t
                B = p
            Case 1
                R = q
                G = V
                B = p
            Case 2
                R = p
                G = V
                B = t
            Case 3
                R = p
                G = q
                B = V
            Case 4
                R = t
                G = p
                B = V
            Case 5
                R = V
                G = p
                B = q
        End Select

        Return {CByte(255.0F * R), CByte(255.0F * G), CByte(255.0F * B)}
    End Function

    '--------------------------------------
    ' 色名処理
    '--------------------------------------
    Public Shared Function GetParsonalName(fullName As String,
                                           Optional ByRef familyName As String = "") As String

        ' Without a suffix, the first marker the name ends with is used and returned through
        ' familyName: "RedBrushKey" skips Brush, matches BrushKey and gives "Red". With no match
        ' familyName stays empty and the name comes back whole.
        If familyName = "" Then
            For Each marker As String In {MARKER_BRUSH, MARKER_BRUSHKEY, MARKER_COLOR, MARKER_COLORKEY}
                If fullName.EndsWith(marker) Then
                    familyName = marker
                    Exit For
                End If
            Next
        End If
        Return Left(fullName, fullName.Length - familyName.Length)
    End Function

    '--------------------------------------
    ' 色空間―変換
    '--------------------------------------
	Public Shared Function ColorTransformer(source As System.Drawing.Color) As Color
		Return System.Windows.Media.Color.FromArgb(source.A, source.R, source.G, source.B)
	End Function

    '--------------------------------------
    ' 色設定
    '--------------------------------------
    ' ARGB整数⇒Color型データに変換
    Public Shared Function ColorFormHex32(ARGB As Integer, Optional Alpha As Boolean = True) As Color
        ' Bytes come off the low end, so index 0 is B and 3 is A: &H80FF8000 gives A &H80, R &HFF,
        ' G &H80, B 0. Alpha False drops the top byte and returns an opaque color.
        Dim HexArray(3) As Byte
        For i As Integer = 0 To 3
            HexArray(i) = CByte(ARGB And &HFF)
            ARGB = ARGB >> 8
        Next

        If Not Alpha Then
            Return Color.FromRgb(HexArray(2), HexArray(1), HexArray(0))
        Else
            Return Color.FromArgb(HexArray(3), HexArray(2), HexArray(1), HexArray(0))
        End If
    End Function
    Public Shared Function ColorToHex32(Item As Color) As Integer
        ' Inverse of ColorFormHex32 with Alpha True; an A of 128 or more sets the sign bit, so the
        ' result is negative.
        Return (CInt(Item.A) << 24) Or (CInt(Item.R) << 16) Or (CInt(Item.G) << 8) Or Item.B
    End Function

    Public Shared Function GetYCrCb_Y(R As Byte, G As Byte, B As Byte) As Byte
        ' Weights sum to 256, so the shift divides by 256: pure green gives 149, white stays 255.
        Return CByte((77 * R + 150 * G + 29 * B) >> 8)
    End Function

    Public Shared Sub Reverse(ByRef R As Byte, ByRef G As Byte, ByRef B As Byte)
        R = CByte(255 - R)
        G = CByte(255 - G)
        B = CByte(255 - B)
    End Sub

    Public Shared Sub Complementary(ByRef R As Byte, ByRef G As Byte, ByRef B As Byte)
        ' max + min minus each channel swaps the largest and smallest and turns hue 180 degrees:
        ' (255,128,0) becomes (0,127,255).
        Dim MaxPlusMin As Integer = CInt(Math.Max(Math.Max(R, G), B)) + Math.Min(Math.Min(R, G), B)

        R = CByte(MaxPlusMin - R)
        G = CByte(MaxPlusMin - G)
        B = CByte(MaxPlusMin - B)
    End Sub

    Public Shared Sub Lighten(ByRef r As Byte, ByRef g As Byte, ByRef b As Byte)

        Dim rr As Integer = CInt(r * 1.1)
        Dim gg As Integer = CInt(g * 1.1)
        Dim bb As Integer = CInt(b * 1.1)

        ' A channel whose scaled value passes 255 keeps its old value, e.g. 240 (264) stays 240,
        ' while 200 becomes 220.
        If rr <= 255 Then r = CByte(rr)
        If gg <= 255 Then g = CByte(gg)
        If bb <= 255 Then b = CByte(bb)
    End Sub

    Public Shared Sub Derken(ByRef r As Byte, ByRef g As Byte, ByRef b As Byte)
        r = CByte(r / 1.1)
        g = CByte(g / 1.1)
        b = CByte(b / 1.1)
    End Sub

    Public Shared Function Synthesis(ParamArray blend() As Color) As Color
        ' Starts from black and lays each color over the running result by its alpha, in argument
        ' order; the output is opaque. Red then blue at A 128 ends near (127,0,128).
        Dim scA As Single

        Dim r, g, b As Integer
        For Each cl As Color In blend
            scA = CSng(cl.A / 255)

            r += (cl.R - r) * scA
            g += (cl.G - g) * scA
            b += (cl.B - b) * scA
        Next

        Return Color.FromRgb(CType(r, System.Byte),
                             CType(g, System.Byte),
                             CType(b, System.Byte))
    End Function

    Public Shared Function Merge(dst As Color, src As Color) As Color
        ' This is the "over" operation on straight-alpha scRGB values, and FromScRgb turns the
        ' linear result back into sRGB bytes, so an opaque gray 128 stays 128. If both inputs are
        ' fully transparent, newA is 0 and the division yields NaN, which FromScRgb writes as 0.
        Dim newA = src.ScA + dst.ScA * (1.0F - src.ScA)
        ' An opaque src gives newA 1 and returns src unchanged.
        Dim newR = (src.ScR * src.ScA + dst.ScR * dst.ScA * (1.0F - src.ScA)) / newA
        Dim newG = (src.ScG * src.ScA + dst.ScG * dst.ScA * (1.0F - src.ScA)) / newA
        Dim newB = (src.ScB * src.ScA + dst.ScB * dst.ScA * (1.0F - src.ScA)) / newA

        Return Color.FromScRgb(newA, newR, newG, newB)
    End Function

End Class
