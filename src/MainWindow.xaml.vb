' Runs the main window of a colour tool. At load it fills chip panels and a name index from the
' WPF, system and GDI+ colour tables, reads output formats from a tab-separated file, and after
' the first render applies command-line switches. Picking a chip, a list row or a search result,
' or moving a channel slider, goes through SelectColor or the slider handler into the shared
' EditColor object and then OutputButton, which rewrites every output button from the current
' colour. Search runs three stages in a fixed order and stops at the first one that yields
' results. The edit buttons transform EditColor or move it between the background, foundation, mix
' and memory swatches, and the clone button relaunches the program with switches that restore this
' state.
Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Colorist.SearchItems

Public Class MainWindow

    'ユーザー定義データー型
    Private Structure OutputFormatItem
        ''' <summary>
        ''' Format is a composite format string whose placeholders index the UnionValues array built
        ''' in OutputButton; Tooltip becomes the generated button's tooltip. Both come from one
        ''' record of the format file.
        ''' </summary>
        Property Format As String
        Property Tooltip As String
    End Structure

    'CONST
    Private Const FORMAT_FILE = "OutputFormat.tsv"
    ''' <summary>
    ''' Command-line switch prefixes, each written as prefix, "=", value. MainWindow_ContentRendered
    ''' matches them case-insensitively, and btnDoppelganger_Click writes them in the same shape. No
    ''' prefix starts another, so the order of the tests does not matter.
    ''' </summary>
    Private Const INITIAL_PALLET = "/PALLET"
    Private Const INITIAL_STEP = "/STEP"
    Private Const INITIAL_VISIBLE = "/VISIBLE"
    Private Const INITIAL_SWITCH = "/SWITCH"
    Private Const INITIAL_QUERY = "/QUERY"

    'Module Lebel Variables
    Private UpDownButtonTargetTable As New Dictionary(Of String, Slider)
    ''' <summary>
    ''' Like UpDownButtonTargetTable, this maps a control's Name to the slider it drives. Both
    ''' tables are filled in MainWindow_Loaded, and a handler indexing them with an unregistered
    ''' name throws.
    ''' </summary>
    Private GradationBarTargetTable As New Dictionary(Of String, Slider)
    ''' <summary>
    ''' FamilyChecker groups the four visibility checkboxes and OptionChecker the two search
    ''' switches; their GetFlag and SetFlag carry that checkbox state through the command line.
    ''' </summary>
    Private FamilyChecker As New CheckerFlag
    Private OptionChecker As New CheckerFlag
    ''' <summary>
    ''' The one colour being edited. It is the palette's DataContext, it is shared with the exporter
    ''' window, and it is the source of every value OutputButton formats.
    ''' </summary>
    Private EditColor As New EditColorParameter
    ''' <summary>
    ''' Filled once by OutputFormatLoader. A generated output button's Tag is its index in this
    ''' list.
    ''' </summary>
    Private ReadOnly OutputFormat As New List(Of OutputFormatItem)

    ''' <summary>
    ''' ロード処理を定義します。
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        '「このプログラムについて」用バインディング
        Me.DataContext = My.Application.Info
        'ウィンドウ・システム・色・一覧生成
        Dim MediaColorItems = GetType(Windows.Media.Colors).GetProperties.Select(Function(color) New With {.Name = color.Name, .Color = CType(color.GetValue(Nothing, Nothing), Windows.Media.Color), .Type = ColorTypeFlag.MediaColor, .IndexLabel = ""})
        ' Reflection over the static properties of Colors gives one item per named WPF colour. The
        ' items share the shape Name, Color, Type, IndexLabel so the later Union can merge them.
        ' ToArray materialises the sorted items so that they are not rebuilt on each enumeration.
        MediaColorItems = MediaColorItems.OrderBy(Function(n) n.Name).ToArray
        For Each Item In MediaColorItems
            Me.wppMediaColorChip.Children.Add(ColorChipMaker(Item.Name, Item.Color))
        Next
        ' SystemColors exposes each system colour as Brush, BrushKey, Color and ColorKey
        ' properties, and filtering by name suffix splits them across four panels. The Brush
        ' values are SolidColorBrush, so the cast reads their Color.
        Dim SysBrushItems = GetType(Windows.SystemColors).GetProperties.Where(Function(brush) brush.Name.EndsWith("Brush")).Select(Function(brush) New With {.Name = brush.Name, .Color = DirectCast(brush.GetValue(Nothing, Nothing), Windows.Media.SolidColorBrush).Color, .Type = ColorTypeFlag.WindowsSystemColor, .IndexLabel = ""})
        SysBrushItems = SysBrushItems.OrderBy(Function(n) n.Name).ToArray
        For Each Item In SysBrushItems
            Me.wppWindowsSysBrushChip.Children.Add(ColorChipMaker(Item.Name, Item.Color))
        Next
        ' BrushKey properties hold resource keys, not brushes. FindResource resolves each key from
        ' this window to its brush, and that brush's colour is used.
        Dim SysBrushKeyItems = GetType(Windows.SystemColors).GetProperties.Where(Function(brush) brush.Name.EndsWith("BrushKey")).Select(Function(brush) New With {.Name = brush.Name, .Color = DirectCast(Me.FindResource(brush.GetValue(Nothing, Nothing)), Windows.Media.SolidColorBrush).Color, .Type = ColorTypeFlag.WindowsSystemColor, .IndexLabel = ""})
        SysBrushKeyItems = SysBrushKeyItems.OrderBy(Function(n) n.Name).ToArray
        For Each Item In SysBrushKeyItems
            Me.wppWindowsSysBrushKeyChip.Children.Add(ColorChipMaker(Item.Name, Item.Color))
        Next
        Dim SysColorItems = GetType(Windows.SystemColors).GetProperties.Where(Function(color) color.Name.EndsWith("Color")).Select(Function(color) New With {.Name = color.Name, .Color = CType(color.GetValue(Nothing, Nothing), Windows.Media.Color), .Type = ColorTypeFlag.WindowsSystemColor, .IndexLabel = ""})
        SysColorItems = SysColorItems.OrderBy(Function(n) n.Name).ToArray
        For Each Item In SysColorItems
            Me.wppWindowsSysColorChip.Children.Add(ColorChipMaker(Item.Name, Item.Color))
        Next
        ' As with the brush keys, each ColorKey is resolved through FindResource, here directly to
        ' a Color.
        Dim SysColorKeyItems = GetType(Windows.SystemColors).GetProperties.Where(Function(color) color.Name.EndsWith("ColorKey")).Select(Function(color) New With {.Name = color.Name, .Color = CType(Me.FindResource(color.GetValue(Nothing, Nothing)), Windows.Media.Color), .Type = ColorTypeFlag.WindowsSystemColor, .IndexLabel = ""})
        SysColorKeyItems = SysColorKeyItems.OrderBy(Function(n) n.Name).ToArray
        For Each Item In SysColorKeyItems
            Me.wppWindowsSysColorKeyChip.Children.Add(ColorChipMaker(Item.Name, Item.Color))
        Next
        'GDI+ユーザー・カラー・一覧生成
        Dim DrawingColorItems = System.Enum.GetNames(GetType(System.Drawing.KnownColor)).Where(Function(color) Not System.Drawing.Color.FromName(color).IsSystemColor).Select(Function(color) New With {.Name = color, .Color = ColorTransformer(System.Drawing.Color.FromName(color)), .Type = ColorTypeFlag.DrawingColor})
        DrawingColorItems = DrawingColorItems.OrderBy(Function(n) n.Name).ToArray
        For Each Item In DrawingColorItems
            Me.wppDrawingColorChip.Children.Add(ColorChipMaker(Item.Name, Item.Color))
        Next
        ' The system half of the same split: the GDI+ colours flagged IsSystemColor, each sorted
        ' by name into their own chip panel.
        Dim DrawingSysColorItems = System.Enum.GetNames(GetType(System.Drawing.KnownColor)).Where(Function(color) System.Drawing.Color.FromName(color).IsSystemColor).Select(Function(color) New With {.Name = color, .Color = ColorTransformer(System.Drawing.Color.FromName(color)), .Type = ColorTypeFlag.DrawingColor})
        DrawingSysColorItems = DrawingSysColorItems.OrderBy(Function(n) n.Name).ToArray
        For Each Item In DrawingSysColorItems
            Me.wppDrawingSysColorChip.Children.Add(ColorChipMaker(Item.Name, Item.Color))
        Next
        'その他・カラー生成
        For Index As Integer = 0 To 15
            ' VB's QBColor gives the Win32 RGB value of QuickBASIC colour number Index. FromWin32
            ' turns that into a GDI+ colour before the conversion to a WPF colour.
            Me.wppOtherColorChip.Children.Add(ColorChipMaker($"QBColor({Index:D})", ColorTransformer(System.Drawing.ColorTranslator.FromWin32(QBColor(Index)))))
        Next
        For Index As Integer = 0 To 15
            ' Choose is 1-based, so index i takes the (i+1)th value from each of the R, G and B
            ' lists. Index 0 gets alpha 0, and every other index gets alpha 255.
            Me.wppOtherColorChip.Children.Add(ColorChipMaker($"MSX-BASIC({Index:D})", Color.FromArgb(If(Index = 0, 0, 255),
                Choose(1 + Index, 0, 0, &H24, &H6D, &H24, &H49, &HB6, &H49, &HFF, &HFF, &HDB, &HDB, &H24, &HDB, &HB6, &HFF),
                Choose(1 + Index, 0, 0, &HDB, &HFF, &H24, &H6D, &H24, &HDB, &H24, &H6D, &HDB, &HDB, &H92, &H49, &HB6, &HFF),
                Choose(1 + Index, 0, 0, &H24, &H6D, &HFF, &HFF, &H24, &HFF, &H24, &H6D, &H24, &H92, &H24, &HB6, &HB6, &HFF))))
        Next
        'オール・カラー検索・生成キャッシュと配色一覧一本化
        Dim ColorItems = MediaColorItems.Union(SysBrushItems).Union(SysBrushKeyItems).Union(SysColorItems).Union(SysColorKeyItems)
        ' The five WPF-side groups are merged and sorted by name. ToArray fixes these exact
        ' objects, so the IndexLabel writes below stay on the instances the list binds to.
        ColorItems = ColorItems.OrderBy(Function(n) n.Name).ToArray

        'リジェクト入力候補一覧用インデックス生成
        Dim PreviousCharacter As String = ""
        ' In the name-sorted array, only the first item of each run with the same first character
        ' gets an IndexLabel. For example, with AliceBlue, AntiqueWhite, Aqua, Beige, AliceBlue
        ' gets "A" and Beige gets "B", while the others keep "".
        For Itemnum As Integer = 0 To ColorItems.Count - 1
            With ColorItems(Itemnum)
                If .Name(0) <> PreviousCharacter Then
                    PreviousCharacter = .Name(0)
                    .IndexLabel = PreviousCharacter
                End If
            End With
        Next
        ' SelectName, both searches and btnDoppelganger_Click later read these same objects
        ' late-bound, through their Name, Color and Type members.
        Me.lstIndex.ItemsSource = ColorItems

        'アップダウンボタン・対象スライダー登録
        With UpDownButtonTargetTable
            ' Keys are control Names, so each up-down button needs a unique Name; Dictionary.Add
            ' throws on a duplicate.
            .Add(Me.udbChA.Name, Me.sldChA)
            .Add(Me.udbChR.Name, Me.sldChR)
            .Add(Me.udbChG.Name, Me.sldChG)
            .Add(Me.udbChB.Name, Me.sldChB)
            .Add(Me.udbChH.Name, Me.sldChH)
            .Add(Me.udbChS.Name, Me.sldChS)
            .Add(Me.udbChV.Name, Me.sldChV)
        End With
        'チャンネル・グラデーションバー登録
        With GradationBarTargetTable
            .Add(Me.rctGradationA.Name, Me.sldChA)
            .Add(Me.rctGradationR.Name, Me.sldChR)
            .Add(Me.rctGradationG.Name, Me.sldChG)
            .Add(Me.rctGradationB.Name, Me.sldChB)
            .Add(Me.rctGradationH.Name, Me.sldChH)
            .Add(Me.rctGradationS.Name, Me.sldChS)
            .Add(Me.rctGradationV.Name, Me.sldChV)
        End With
        'リジェクトオプション・チェックファグ登録
        With FamilyChecker
            .Add(Me.chkVisibleBrash)
            .Add(Me.chkVisibleBrushKey)
            .Add(Me.chkVisibleColor)
            .Add(Me.chkVisibleColorKey)
        End With
        'リジェクトオプション・チェックファグ登録
        With OptionChecker
            .Add(Me.chkIgnore)
            .Add(Me.chkInclude)
        End With

        '配置カラーデータ・コントロール
        Me.gbxPallet.DataContext = Me.EditColor

        '出力書式ファイル読み込み
        OutputFormatLoader()
        '出力欄生成
        For Index As Integer = 0 To OutputFormat.Count - 1
            ' Formats starting with "!" get no button, but the loop index is still stored in Tag,
            ' so every Tag stays a valid index into OutputFormat.
            If Not OutputFormat(Index).Format.StartsWith("!") Then
                Me.wppOutput.Children.Add(
                    New Button With {
                        .Content = OutputFormat(Index).Format,
                        .ToolTip = OutputFormat(Index).Tooltip,
                        .Tag = Index
                    }
                )
            End If
        Next
    End Sub

    ''' <summary>
    ''' Switches are applied after the first render, once Loaded has built the lists and bound
    ''' EditColor. They are read in argument order, so a repeated switch overrides an earlier one.
    ''' The first argument is the program path and matches no prefix.
    ''' </summary>
    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        For Each Parameter In Environment.GetCommandLineArgs
            If Parameter.StartsWith(INITIAL_PALLET, StringComparison.OrdinalIgnoreCase) Then

                ' Everything after the first "=" is split by commas. Without an "=", IndexOf gives
                ' -1 and the whole argument is used, which matches no colour.
                Dim ColorValue() As String = Parameter.Substring(Parameter.IndexOf("="c) + 1).Split(","c)
                Dim Number As Integer
                ' A first value made only of hex digits is treated as a number and passed with the
                ' flag True. Anything else is looked up as a colour name in the index.
                If Integer.TryParse(ColorValue(0), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.CurrentCulture, Number) Then
                    EditColor.SetColor(ColorFormHex32(Number, True))
                Else
                    SelectName(ColorValue(0))
                End If
                ' Optional second, third and fourth values set the background, foundation and
                ' memory swatches, and an unparsable value leaves its swatch as it was. The
                ' foundation gets the flag False, in line with btnSetFoundation_Click dropping
                ' alpha.
                If ColorValue.Length > 1 Then
                    If Integer.TryParse(ColorValue(1), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.CurrentCulture, Number) Then
                        rctBack.Fill = New SolidColorBrush(ColorFormHex32(Number, True))
                    End If
                End If
                If ColorValue.Length > 2 Then
                    If Integer.TryParse(ColorValue(2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.CurrentCulture, Number) Then
                        rctFoundation.Fill = New SolidColorBrush(ColorFormHex32(Number, False))
                    End If
                End If
                If ColorValue.Length > 3 Then
                    If Integer.TryParse(ColorValue(3), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.CurrentCulture, Number) Then
                        rctMemory.Fill = New SolidColorBrush(ColorFormHex32(Number, True))
                    End If
                End If

            ElseIf Parameter.StartsWith(INITIAL_STEP, StringComparison.OrdinalIgnoreCase) Then

                Dim Number As Integer
                ' Parsed as a plain decimal integer; any other value leaves the step slider
                ' unchanged.
                If Integer.TryParse(Parameter.Substring(Parameter.IndexOf("="c) + 1), Number) Then
                    Me.sldStep.Value = Number
                End If

            ElseIf Parameter.StartsWith(INITIAL_VISIBLE, StringComparison.OrdinalIgnoreCase) Then
                ' The text after "=" goes to SetFlag unchanged; it is the string GetFlag produced
                ' in btnDoppelganger_Click.
                Me.FamilyChecker.SetFlag(Parameter.Substring(Parameter.IndexOf("="c) + 1))

            ElseIf Parameter.StartsWith(INITIAL_SWITCH, StringComparison.OrdinalIgnoreCase) Then
                Me.OptionChecker.SetFlag(Parameter.Substring(Parameter.IndexOf("="c) + 1))

            ElseIf Parameter.StartsWith(INITIAL_QUERY, StringComparison.OrdinalIgnoreCase) Then
                ' Setting Text raises TextChanged, so the restored query is searched at once.
                Me.txtQuery.Text = Parameter.Substring(Parameter.IndexOf("="c) + 1)
            End If
        Next

    End Sub

#Region "Common"

    ''' <summary>
    ''' 指定 Button に Click イベントを発生させます。
    ''' </summary>
    ''' <param name="TargetButton">発生対象の Button</param>
    Private Sub ButtonPerformClick(TargetButton As Button)
        ' Invoking through the automation peer raises the button's Click as a real click would, so
        ' its Click handler runs without its logic being duplicated here.
        CType(New Windows.Automation.Peers.ButtonAutomationPeer(TargetButton), Windows.Automation.Provider.IInvokeProvider).Invoke()
    End Sub

#End Region

#Region "ヘッダー部"

    ''' <summary>
    ''' 「このプログラムについて」ダイアログを生成し Show メソッドを実行します。
    ''' </summary>
    Private Sub btnAbout_Click(sender As Object, e As RoutedEventArgs) Handles btnAbout.Click
        ' With Owner set, the dialog stays in front of this window, and ShowDialog blocks until it
        ' closes.
        Dim AboutWindow As New WindowAbout With {
            .Owner = Me
        }
        AboutWindow.ShowDialog()
    End Sub

#End Region

#Region "配色一覧部"

    ''' <summary>
    ''' 指定の情報から色見本ボタンを生成します。
    ''' </summary>
    ''' <param name="ItemName">色見本のアイテム名</param>
    ''' <param name="ItemColor">色見本の色</param>
    ''' <returns>生成された色見本のインスタンス</returns>
    Private Function ColorChipMaker(ItemName As String, ItemColor As Color) As Button
        ' The chip style comes from tabChips' resources, so every chip shares one look.
        Dim ChipStyle As Style = tabChips.Resources("ChipStyle")
        Dim ChipBgBrush As New SolidColorBrush(ItemColor)
        ' Luma from GetYCrCb_Y below 136 gives white text and anything else gives black, so the
        ' label contrasts with the chip. A black chip gets white text and a white chip gets black.
        Dim ChipFgBrush As Brush = New SolidColorBrush(If(GetYCrCb_Y(ItemColor.R, ItemColor.G, ItemColor.B) < 136, Colors.White, Colors.Black))
        Dim ToolContent As New StringBuilder
        ' The tooltip shows the channels in decimal on the first line and the packed ColorToHex32
        ' value in hex on the second.
        ToolContent.AppendLine($"ARGB(10) = {ItemColor.A}, {ItemColor.R}, {ItemColor.G}, {ItemColor.B}")
        ToolContent.Append($"ARGB(16) = {ColorToHex32(ItemColor):X2}")
        Return New Button With {
            .Style = ChipStyle,
            .Background = ChipBgBrush,
            .Foreground = ChipFgBrush,
            .Content = ItemName,
            .ToolTip = New ToolTip With {.Content = ToolContent.ToString}
        }
    End Function
    ''' <summary>
    ''' 配色一覧選択を整理し、選択結果を処理する SelectedColor メソッドを実行します。
    ''' </summary>
    Private Sub ColorList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstIndex.SelectionChanged, lstResult.SelectionChanged
        ' One handler serves both the index list and the result list.
        Dim TargetList As ListBox = sender
        ' SelectedIndex is -1 when a list is cleared, so clearing a list (here or in
        ' sldChannel_ValueChanged) re-enters this handler without effect.
        If TargetList.SelectedIndex <> -1 Then
            ' The index is saved first. SelectColor updates EditColor, and if the channel sliders
            ' follow, sldChannel_ValueChanged clears both lists. Restoring StoredIndex afterwards
            ' keeps the chosen row selected.
            Dim StoredIndex As Integer = TargetList.SelectedIndex
            With TargetList.SelectedItem
                ' Color and Name are read late-bound, so any row type with those members works
                ' here.
                SelectColor(.Color, .Name)
            End With
            ' Only one of the two lists keeps a selection at a time.
            If sender Is Me.lstIndex Then
                Me.lstResult.SelectedIndex = -1
            Else
                Me.lstIndex.SelectedIndex = -1
            End If
            TargetList.SelectedIndex = StoredIndex
        End If
    End Sub
    ''' <summary>
    ''' 自身に接続する SelectedColor メソッドを実行します。
    ''' </summary>
    Private Sub ColorChip_Selected(sender As Object, e As RoutedEventArgs)
        ' e.Source is the element that raised the routed event. Only an exact Button, the type
        ' ColorChipMaker creates, is handled.
        If e.Source.GetType Is GetType(Button) Then
            With CType(e.Source, Button)
                ' The chip's colour is read back from its background brush and its name from its
                ' Content.
                SelectColor(DirectCast(.Background, SolidColorBrush).Color, .Content)
                ' Both lists are cleared because a chip may not match any row.
                Me.lstIndex.SelectedIndex = -1
                Me.lstResult.SelectedIndex = -1
            End With
        End If
    End Sub
    ''' <summary>
    ''' 指定された名前の色を一覧から抽出し、その色情報を SelectedColor メソッドに要求します。
    ''' </summary>
    ''' <param name="name">調査する色の名前</param>
    Private Sub SelectName(name As String)
        ' Each matching item is selected in turn, so with several case-insensitive matches the
        ' last one wins, and with no match the selection is unchanged. Selecting raises
        ' ColorList_SelectionChanged, which applies the colour.
        For Each target In lstIndex.ItemsSource
            If DirectCast(target.Name, String).Equals(name, StringComparison.CurrentCultureIgnoreCase) Then
                Me.lstIndex.SelectedItem = target
                Me.lstIndex.ScrollIntoView(target)
            End If
        Next
    End Sub
    ''' <summary>
    ''' 指定された色情報を元に各テキストボックス、ボタン、色見本へ色を転写します。
    ''' </summary>
    ''' <param name="target">指定された色情報</param>
    ''' <param name="name">指定された色名称</param>
    Private Sub SelectColor(target As Color, name As String)
        ' The order matters. SetColor may move the sliders and make sldChannel_ValueChanged write
        ' the hex string to the status, so OutputButton(name) runs afterwards to put the name
        ' back.
        EditColor.SetColor(target)
        OutputButton(name)
    End Sub

    ''' <summary>
    ''' 「ウィンドウ・システム・カラー一覧」ダイアログのインスタンスを生成し、ShowDialog メソッドを実行します。
    ''' </summary>
    Private Sub btnWinSysColors_Click(sender As Object, e As RoutedEventArgs) Handles btnWinSysColors.Click
        ' ChoicedName is preset with the current status text and read back after the dialog
        ' closes.
        Dim WinSysColor As New WindowSystemColors With {.Owner = Me, .ChoicedName = btnOutputStatus.Content.ToString}
        WinSysColor.ShowDialog()
        ' DialogResult is nullable; only True with a non-empty name leads to a selection.
        If WinSysColor.DialogResult AndAlso WinSysColor.ChoicedName <> "" Then
            SelectName(WinSysColor.ChoicedName)
        End If
    End Sub

#End Region

#Region "カラー編集部"

    ''' <summary>
    ''' マウスの左ボタン押下を受け取り、接続した btnSetFoundation の Click イベント処理を実行します
    ''' </summary>
    Private Sub rctFoundation_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles rctFoundation.MouseLeftButtonDown
        ' Clicking the foundation swatch acts as the set-foundation button.
        ButtonPerformClick(Me.btnSetFoundation)
    End Sub
    ''' <summary>
    ''' マウスの左ボタン押下を受け取り、接続した btnTrade の Click イベント処理を実行します
    ''' </summary>
    Private Sub rctSample_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles rctBack.MouseLeftButtonDown, rctMix.MouseLeftButtonDown
        ' Clicking either the background swatch or the mix swatch acts as the trade button.
        ButtonPerformClick(Me.btnTrade)
    End Sub

    ''' <summary>
    ''' 対象要素のチャンネル値を設定します。
    ''' </summary>
    Private Sub ChannelGradation_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles rctGradationA.MouseLeftButtonDown, rctGradationB.MouseLeftButtonDown, rctGradationG.MouseLeftButtonDown, rctGradationR.MouseLeftButtonDown, rctGradationH.MouseLeftButtonDown, rctGradationS.MouseLeftButtonDown, rctGradationV.MouseLeftButtonDown
        ' Each gradation bar is as wide in pixels as its slider's range (255, 360 for H, 100 for S
        ' and V), so the click X is the channel value itself. For example, a click 100 px into H
        ' gives 100.
        Me.GradationBarTargetTable(DirectCast(sender, Shapes.Rectangle).Name).Value = e.GetPosition(sender).X
    End Sub
    ''' <summary>
    ''' クリックされた番号に対してステップ値を加減算し、その結果を対象の号数に設定します。
    ''' </summary>
    ''' <param name="e">イベントのアップダウン（1;Up -1;Down）・情報を保持</param>
    Private Sub udbColorChannel_Click(sender As Object, e As UpDownEventArgs) Handles udbChA.Click, udbChR.Click, udbChG.Click, udbChB.Click, udbChH.Click, udbChS.Click, udbChV.Click
        ' The slider is found by the button's Name. Its value moves by one step in the button's
        ' direction and is clamped to the slider's own range. With step 10, R at 250 going Up
        ' gives 260, clamped to 255; R at 5 going Down gives -5, clamped to 0.
        With UpDownButtonTargetTable(DirectCast(sender, UpDownButton).Name)
            .Value = Math.Max(.Minimum, Math.Min(.Value + CInt(e.UpDown) * sldStep.Value, .Maximum))
        End With
    End Sub
    ''' <summary>
    ''' クリックされた加減算記号にとって無駄のないように、ステップ値を加減算して色値に割り当てます。
    ''' </summary>
    ''' <param name="e">イベントのアップダウン（1;Up -1;Down）・情報を保持</param>
    Private Sub udbChRGB_Click(sender As Object, e As UpDownEventArgs) Handles udbChRGB.Click
        ' Each channel moves by at most the step and stops at 0 or 255 on its own, so channels at
        ' a limit stay put while the others keep moving. With step 10, (250,100,0) goes Up to
        ' (255,110,10) and Down to (240,90,0).
        With EditColor
            Select Case e.UpDown
                Case UpDownDirection.Down
                    ' The step is compared with the room left toward 0, and only that remainder is
                    ' used when the step is larger.
                    .R -= If(Me.sldStep.Value > EditColor.R, EditColor.R, Me.sldStep.Value)
                    .G -= If(Me.sldStep.Value > EditColor.G, EditColor.G, Me.sldStep.Value)
                    .B -= If(Me.sldStep.Value > EditColor.B, EditColor.B, Me.sldStep.Value)
                Case UpDownDirection.Up
                    .R += If(Me.sldStep.Value > (&HFF - EditColor.R), &HFF - EditColor.R, Me.sldStep.Value)
                    .G += If(Me.sldStep.Value > (&HFF - EditColor.G), &HFF - EditColor.G, Me.sldStep.Value)
                    .B += If(Me.sldStep.Value > (&HFF - EditColor.B), &HFF - EditColor.B, Me.sldStep.Value)
            End Select
        End With
    End Sub

    '入力欄直接変更
    ''' <summary>
    ''' スライダーの数値変更を受けて、一覧の選択を解除し出力配色を更新します。
    ''' </summary>
    Private Sub sldChannel_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldChA.ValueChanged, sldChR.ValueChanged, sldChG.ValueChanged, sldChB.ValueChanged, sldChH.ValueChanged, sldChS.ValueChanged, sldChV.ValueChanged
        ' A list is cleared only if something is selected, so SelectionChanged is not raised for
        ' nothing.
        If Me.lstIndex.SelectedIndex > -1 Then Me.lstIndex.SelectedIndex = -1
        If Me.lstResult.SelectedIndex > -1 Then Me.lstResult.SelectedIndex = -1
        ' The status becomes the mix swatch's colour string, which WPF formats as "#AARRGGBB".
        ' That is not a KnownColor name, so OutputButton falls back to EditColor's channels.
        OutputButton(DirectCast(Me.rctMix.Fill, SolidColorBrush).Color.ToString)
    End Sub

#End Region

#Region "出力配色部"

    Private Sub OutputFormatLoader()
        ' Without the file, OutputFormat stays empty and only the status output is updated.
        If Not IO.File.Exists(FORMAT_FILE) Then Exit Sub
        Try
            ' The file is looked up relative to the current working directory and read as UTF-8.
            Using TextFieldParser As New FileIO.TextFieldParser(FORMAT_FILE, System.Text.Encoding.GetEncoding("utf-8"))
                TextFieldParser.Delimiters = {vbTab}
                ' Only the first two fields of each record are used. A record with fewer fields
                ' throws, and the catch below reports it; formats read before it stay loaded.
                Do Until TextFieldParser.EndOfData
                    Dim CurrentField() As String = TextFieldParser.ReadFields
                    OutputFormat.Add(New OutputFormatItem With {
                        .Format = CurrentField(0),
                        .Tooltip = CurrentField(1)
                    })
                Loop
            End Using
        Catch Exep As Exception
            ' Loading stops at the first error, which is shown in a message box instead of
            ' propagating.
            MessageBox.Show($"出力書式設定ファイルの読み込みに失敗しました。{vbCrLf & vbCrLf}" & Exep.Message, Me.Title, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

#Region "検索部"

    ''' <summary>
    ''' テキスト入力変更を受けて検索処理「Searcher」を実行します。
    ''' </summary>
    Private Sub txtQuery_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtQuery.TextChanged
        ' Every text change runs a full search, including changes made by HexPad_Click,
        ' btnSearchOrder_Click and the /QUERY switch.
        Searcher()
    End Sub
    ''' <summary>
    ''' チェックボックス変更を受けて検索処理「Searcher」を実行します。
    ''' </summary>
    Private Sub chkOption_CheckedChenge(sender As Object, e As RoutedEventArgs) Handles chkIgnore.Checked, chkIgnore.Unchecked, chkInclude.Checked, chkInclude.Unchecked
        Searcher()
    End Sub
    ''' <summary>
    ''' 全検索処理を管理します。
    ''' </summary>
    Private Sub Searcher()
        ' A Wait cursor marks a search in progress. While it is set, DoEvents pumps dispatcher
        ' work until Searcher resets the cursor at its end.
        Do Until Me.Cursor IsNot Cursors.Wait
            DoEvents()
        Loop
        ' Old results are cleared first, so an empty query or a lone "#" leaves the result list
        ' empty.
        Me.lstResult.ItemsSource = Nothing
        If String.IsNullOrWhiteSpace(Me.txtQuery.Text) OrElse Me.txtQuery.Text = "#" Then Exit Sub
        Me.Cursor = Cursors.Wait
        ' Items reflects whatever ItemsSource is current, so its Count after each stage shows
        ' whether that stage found anything. The stages run in turn: nearness (only for "#hex"),
        ' then name match, then numeric input.
        Dim Results As ItemCollection = Me.lstResult.Items
        Search_Nearness()
        If Results.Count = 0 Then Search_Name()
        If Results.Count = 0 Then DirectInput()
        Me.Cursor = Nothing
    End Sub
    ''' <summary>
    ''' DoEvents 実行処理
    ''' </summary>
    Private Sub DoEvents()
        ' Invoke on the UI thread at Render priority returns only after queued work of that
        ' priority or higher, rendering included, has run. The empty lambda does nothing itself.
        Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Render, Sub() Exit Sub)
    End Sub

    ''' <summary>
    ''' 色指定を元に色の近似値検索を行い、結果取得後 inrctRuler へ色指定を要求します。
    ''' </summary>
    Private Sub Search_Nearness()
        ' Handles queries like "#FF8000": a "#" followed by hex digits.
        If Me.txtQuery.Text.StartsWith("#") Then
            Dim HexValue As Integer
            If Integer.TryParse(Me.txtQuery.Text.Substring(1), Globalization.NumberStyles.HexNumber, Nothing, HexValue) Then
                Dim Results As New List(Of ResultItem)
                ' The flag is False, the same value DirectInput uses for six hex digits or fewer.
                Dim RuleColor As Color = ColorFormHex32(HexValue, False)
                ' Checking chkInclude widens the search from the WPF named colours to the system
                ' colours as well; an indeterminate IsChecked counts as unchecked.
                Dim RuleType As ColorTypeFlag = If(Me.chkInclude.IsChecked, ColorTypeFlag.MediaColor Or ColorTypeFlag.WindowsSystemColor, ColorTypeFlag.MediaColor)
                ' Only items whose type overlaps RuleType and which are fully opaque are kept,
                ' because the distance ignores alpha. Each kept item carries its distance from the
                ' query colour.
                Results.AddRange(
                    Me.lstIndex.ItemsSource.Cast(Of Object).Where(Function(item) (item.Type And RuleType) <> ColorTypeFlag.Unknown AndAlso item.Color.A = 255).Select(Function(item) New ResultItem(item.Name, item.Color, item.Type, Nearness(RuleColor, item.Color)))
                )
                Results.Sort(New ColorNearnessSorter)
                Me.lstResult.ItemsSource = Results
            End If
        End If

    End Sub
    ''' <summary>
    ''' 2色間の距離として返します。
    ''' </summary>
    ''' <param name="Color1">距離計算の色 A</param>
    ''' <param name="Color2">距離計算の色 B</param>
    ''' <returns>計算された色間</returns>
    Private Function Nearness(Color1 As Color, Color2 As Color) As Double
        ' Straight-line distance in RGB space. From (255,0,0) to (250,10,0) it is √(25+100+0) ≈
        ' 11.18, and it ranges from 0 up to about 441.67 between black and white.
        Return Distance3D_P2P(Color1.R, Color1.G, Color1.B, Color2.R, Color2.G, Color2.B)
    End Function
    ''' <summary>
    ''' 2点間の距離を返します。
    ''' </summary>
    ''' <param name="x1">座標１のX値</param>
    ''' <param name="y1">座標１のY値</param>
    ''' <param name="z1">座標１のZ値</param>
    ''' <param name="x2">座標2のX値</param>
    ''' <param name="y2">座標2のY値</param>
    ''' <param name="z2">座標2のZ値</param>
    ''' <returns>2点間の距離</returns>
    Private Function Distance3D_P2P(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double) As Double
        Return Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
    End Function
    ''' <summary>
    ''' 色名称のインデックスを元に名称検索を行い、結果取得後 selectItemLB へ色指定を要求します。
    ''' </summary>
    Private Sub Search_Name()
        ' PartialItem ends up holding the last exact-name match, which is scrolled into view.
        Dim Results As New List(Of ResultItem)
        Dim PartialItem As ResultItem = Nothing
        ' chkIgnore chooses case-insensitive matching in the current culture.
        Dim MatchMode As StringComparison = If(Me.chkIgnore.IsChecked, StringComparison.CurrentCultureIgnoreCase, StringComparison.CurrentCulture)
        Dim SearchType As ColorTypeFlag = If(Me.chkInclude.IsChecked, ColorTypeFlag.MediaColor Or ColorTypeFlag.WindowsSystemColor, ColorTypeFlag.MediaColor)
        For Each Items In Me.lstIndex.ItemsSource
            Dim SearchName As String = Items.Name
            Dim SearchColor As Color = Items.Color
            Dim SearchColorType As ColorTypeFlag = Items.Type
            Dim MatchingLevel As MatchingLevel = MatchingLevelJudge(SearchName, Me.txtQuery.Text, MatchMode)
            ' Both operands convert to Boolean, with nonzero meaning true. The type test needs
            ' overlapping flags, and the level test needs a nonzero level.
            If (SearchColorType And SearchType) AndAlso MatchingLevel Then
                Dim Item As New ResultItem(SearchName, SearchColor, SearchColorType, MatchingLevel)
                Results.Add(Item)
                If MatchingLevel = MatchingLevel.Whole Then
                    PartialItem = Item
                End If
            End If
        Next
        ' Results keep the index's name order, not match-level order; only the exact match is
        ' scrolled into view.
        Me.lstResult.ItemsSource = Results
        If Not IsNothing(PartialItem) Then
            Me.lstResult.ScrollIntoView(PartialItem)
        End If
    End Sub
    ''' <summary>
    ''' 文字列のマッチング状況を列挙型変数で返します。
    ''' </summary>
    ''' <param name="S1">比較値</param>
    ''' <param name="S2">担当基準値</param>
    ''' <param name="Comparison">比較タイプ</param>
    ''' <returns>マッチング判定（列挙型 MatchingLevel）</returns>
    Private Function MatchingLevelJudge(S1 As String, S2 As String, Comparison As StringComparison) As MatchingLevel
        ' The tests run from most to least specific. For query "Blue" with case ignored: "Blue" is
        ' Whole, "BlueViolet" is Starts, "AliceBlue" is Include and "Red" is Ignore.
        If S1.Equals(S2, Comparison) Then
            Return MatchingLevel.Whole
        ElseIf S1.StartsWith(S2, Comparison) Then
            Return MatchingLevel.Starts
        ElseIf S1.IndexOf(S2, Comparison) > -1 Then
            Return MatchingLevel.Include
        Else
            Return MatchingLevel.Ignore
        End If
    End Function
    ''' <summary>
    ''' 検索文字列を整理した後に整理した文字列で RGB カラーを生成し、生成された色情報をセットした色見本登録処理を実行します。<br />
    ''' 検索文字列が16進数文字列の場合、アルファの有無で処理は変化します。
    ''' </summary>
    Private Sub DirectInput()
        ' Reached only from Searcher, so the query is neither blank nor a lone "#", and First
        ' always has a character to read.
        Dim Parsed As Boolean
        Dim HexStyle As Boolean
        Dim HexValue As Integer
        Select Case Me.txtQuery.Text.First
            ' A leading space or sign means decimal, parsed with NumberStyles.Integer, which
            ' allows surrounding white space and a sign; the flag is then True. For example, "-1"
            ' parses to -1.
            Case " "c, "+"c, "-"c
                Parsed = Integer.TryParse(Me.txtQuery.Text, Globalization.NumberStyles.Integer, Nothing, HexValue)
                HexStyle = True
            Case Else
                ' Otherwise the text is hex, and more than six digits sets the flag: "FF8000"
                ' gives False and "80FF8000" gives True. Eight digits with the top bit set parse
                ' to a negative Int32 ("FFFFFFFF" gives -1), and more than eight fail. A "#"
                ' prefix also fails here.
                Parsed = Integer.TryParse(Me.txtQuery.Text, Globalization.NumberStyles.HexNumber, Nothing, HexValue)
                HexStyle = (Me.txtQuery.Text.Length > 6)
        End Select
        If Parsed Then
            ' On success the only result is the parsed colour.
            Me.lstResult.ItemsSource = {New ResultItem(ColorFormHex32(HexValue, HexStyle))}
        End If
    End Sub

    ''' <summary>
    ''' 16進数パッドの入力を検索欄へ反映します。
    ''' </summary>
    Private Sub HexPad_Click(sender As Object, e As RoutedEventArgs)
        ' The pressed pad button's caption is the key to apply.
        Dim Key As String = DirectCast(e.Source, Button).Content.ToString
        Dim Position As Integer
        With Me.txtQuery
            If Key = "#" Then
                ' "#" with all the text selected (an empty box counts, since both lengths are 0)
                ' or with Ctrl held replaces the query with just "#", which Searcher treats as no
                ' query.
                If .Text.Length = .SelectionLength OrElse My.Computer.Keyboard.CtrlKeyDown Then
                    .Text = Key
                    Position = .Text.Length
                Else
                    ' Otherwise "#" toggles the leading prefix and keeps the caret on the same
                    ' character. "FF00" with the caret at 2 becomes "#FF00" with the caret at 3,
                    ' and removing the prefix moves the caret back one, but never below 0.
                    Position = .SelectionStart
                    If .Text.StartsWith(Key) Then
                        .Text = .Text.Substring(1)
                        Position = Math.Max(Position - 1, 0)
                    Else
                        .Text = Key & .Text
                        Position += 1
                    End If
                End If
            Else
                ' Other keys replace any selection and insert at the caret. "ABC" with "B"
                ' selected and key "7" becomes "A7C" with the caret at 2.
                Dim Query As String = Me.txtQuery.Text
                Position = .SelectionStart
                If .SelectionLength > 0 Then
                    Query = Query.Remove(Position, .SelectionLength)
                End If
                .Text = Query.Insert(Position, Key)
                Position += 1
            End If
        End With
        ' Assigning Text resets the caret, so the computed position is restored afterwards; each
        ' assignment has already triggered a search.
        Me.txtQuery.SelectionStart = Position
        ' Focus goes back to the box so typing can continue.
        Keyboard.Focus(Me.txtQuery)
    End Sub

    ''' <summary>
    ''' 名前時のパーソナル名称の処理をします。
    ''' </summary>
    Private Sub cmnPersonalize_Click(sender As Object, e As RoutedEventArgs)
        ' The query is replaced by GetParsonalName's result, and chkInclude is checked so that
        ' searches also cover the system colours. If chkInclude was unchecked, its Checked event
        ' runs another search.
        Me.txtQuery.Text = GetParsonalName(Me.txtQuery.Text, "")
        Me.chkInclude.IsChecked = True
    End Sub

#End Region

#Region "編集部"

    ''' <summary>
    ''' EditColor の色を反転します。
    ''' </summary>
    Private Sub btnReverse_Click(sender As Object, e As RoutedEventArgs) Handles btnReverse.Click
        ColorFunction.Reverse(EditColor.R, EditColor.G, EditColor.B)
    End Sub
    ''' <summary>
    ''' Xamarin.Forms.Color.Complementary を移植 : https://github.com/xamarin/Xamarin.Forms/blob/master/Xamarin.Forms.Core/Color.cs
    ''' </summary>
    Private Sub btnComplementary_Click(sender As Object, e As RoutedEventArgs) Handles btnComplementary.Click
        ColorFunction.Complementary(EditColor.R, EditColor.G, EditColor.B)
    End Sub
    ''' <summary>
    ''' Cr/Cb 無カラー化の後に引用式でモノクロ化します。
    ''' </summary>
    Private Sub btnMonochrome_Click(sender As Object, e As RoutedEventArgs) Handles btnMonochrome.Click
        ' GetYCrCb_Y's luma, the same value that picks chip text colour, is written to all three
        ' channels. Only R, G and B are assigned here, so alpha is left as it was.
        With EditColor
            Dim GreyScale As Byte = ColorFunction.GetYCrCb_Y(.R, .G, .B)
            .R = GreyScale : .G = GreyScale : .B = GreyScale
        End With
    End Sub
    ''' <summary>
    ''' 改良ニュートン法によるの立方体を解く公式に基づいて暗い色に変換します。
    ''' </summary>
    Private Sub rptDark_Click(sender As Object, e As RoutedEventArgs) Handles rptDark.Click
        ColorFunction.Derken(EditColor.R, EditColor.G, EditColor.B)
    End Sub
    ''' <summary>
    ''' 改良ニュートン法によるの立方体を解く公式に基づいて明るい色に変換します。<br />
    ''' </summary>
    Private Sub rptLight_Click(sender As Object, e As RoutedEventArgs) Handles rptLight.Click
        ColorFunction.Lighten(EditColor.R, EditColor.G, EditColor.B)
    End Sub

    ''' <summary>
    ''' 各要素上の色を合成式で合成し、EditColor へセットします。
    ''' </summary>
    Private Sub btnSynthesis_Click(sender As Object, e As RoutedEventArgs) Handles btnSynthesis.Click
        ' The colours go to Synthesis in this order: foundation, background, mix.
        EditColor.SetColor(ColorFunction.Synthesis({DirectCast(rctFoundation.Fill, SolidColorBrush).Color, DirectCast(rctBack.Fill, SolidColorBrush).Color, DirectCast(rctMix.Fill, SolidColorBrush).Color}))
    End Sub
    ''' <summary>
    ''' 背景上の描画色を透過式（合成／分解）で合成し、EditColor へセットします。
    ''' </summary>
    Private Sub btnMerge_Click(sender As Object, e As RoutedEventArgs) Handles btnMerge.Click
        ' Merge takes the background colour first and the mix colour second.
        EditColor.SetColor(ColorFunction.Merge(DirectCast(rctBack.Fill, SolidColorBrush).Color, DirectCast(rctMix.Fill, SolidColorBrush).Color))
    End Sub
    ''' <summary>
    ''' EditColor の色を背景色に設定します。
    ''' </summary>
    Private Sub btnSetBack_Click(sender As Object, e As RoutedEventArgs) Handles btnSetBack.Click
        With EditColor
            ' Alpha is kept, unlike the foundation.
            Me.rctBack.Fill = New SolidColorBrush(Color.FromArgb(.A, .R, .G, .B))
        End With
    End Sub
    ''' <summary>
    ''' EditColor の色を下地色に設定します。
    ''' </summary>
    Private Sub btnSetFoundation_Click(sender As Object, e As RoutedEventArgs) Handles btnSetFoundation.Click
        With EditColor
            ' FromRgb makes the foundation opaque whatever the edit alpha is, consistent with the
            ' False flag used for it elsewhere.
            Me.rctFoundation.Fill = New SolidColorBrush(Color.FromRgb(.R, .G, .B))
        End With
    End Sub
    ''' <summary>
    ''' 背景色と描画色を入れ替えます。
    ''' </summary>
    Private Sub btnTrade_Click(sender As Object, e As RoutedEventArgs) Handles btnTrade.Click
        ' The With expression is evaluated once, so the old background brush is still held after
        ' Fill is replaced. The background takes the mix brush, and EditColor takes the old
        ' background colour.
        With CType(Me.rctBack.Fill, SolidColorBrush)
            Me.rctBack.Fill = Me.rctMix.Fill
            EditColor.SetColor(.Color)
        End With
    End Sub
    ''' <summary>
    ''' EditColor の色を記憶します。
    ''' </summary>
    Private Sub btnMemory_Click(sender As Object, e As RoutedEventArgs) Handles btnMemory.Click
        With EditColor
            ' The memory keeps the edit colour's alpha as well.
            Me.rctMemory.Fill = New SolidColorBrush(Color.FromArgb(.A, .R, .G, .B))
        End With
    End Sub
    ''' <summary>
    ''' 記憶されている色を描画色にセットします。
    ''' </summary>
    Private Sub btnPlayBack_Click(sender As Object, e As RoutedEventArgs) Handles btnPlayBack.Click
        EditColor.SetColor(DirectCast(Me.rctMemory.Fill, SolidColorBrush).Color)
    End Sub
    ''' <summary>
    ''' memoryオブジェクトが保存している色と、主コントロールが所持している色を交換します。
    ''' </summary>
    Private Sub btnSwap_Click(sender As Object, e As RoutedEventArgs) Handles btnSwap.Click
        Dim Temp As SolidColorBrush
        With EditColor
            ' Temp copies the edit colour before SetColor overwrites it, so the memory and edit
            ' colours trade places.
            Temp = New SolidColorBrush(Color.FromArgb(.A, .R, .G, .B))
        End With
        EditColor.SetColor(DirectCast(Me.rctMemory.Fill, SolidColorBrush).Color)
        Me.rctMemory.Fill = Temp

    End Sub

    ''' <summary>
    ''' 現在の状態を一次コピーするユーティリティです。<br />
    ''' 新しく処理を走らせ、元処理が終了しても生き残る操作もやろうと思えばできますよ。<br />
    ''' ただ、今は操作性的にまだ、間に合っていますので。<br />
    ''' 自身の複製処理をここでマネージドメソッドとして呼び出します。<br />
    ''' フレームワークに依存するため、マネージドメソッドを使いました
    ''' </summary>
    Private Sub btnDoppelganger_Click(sender As Object, e As RoutedEventArgs) Handles btnDoppelganger.Click
        Dim Param As New StringBuilder
        ' These arguments match what MainWindow_ContentRendered reads: the status text without "#"
        ' (hex or a colour name), then background, foundation and memory in hex. A name that the
        ' index does not hold, such as a GDI+ or QBColor chip's, goes as the edit colour in hex,
        ' since SelectName could not find it. The query is quoted so its spaces survive argument
        ' splitting.
        Dim EditName As String = btnOutputStatus.Content.ToString.Replace("#", "")
        If Not lstIndex.ItemsSource.Cast(Of Object).Any(Function(n) DirectCast(n.Name, String).Equals(EditName, StringComparison.CurrentCultureIgnoreCase)) Then EditName = ColorToHex32(DirectCast(rctMix.Fill, SolidColorBrush).Color).ToString("X")
        Param.Append(String.Format("{0}={1},{2},{3},{4}", INITIAL_PALLET, EditName, ColorToHex32(DirectCast(rctBack.Fill, SolidColorBrush).Color).ToString("X"), ColorToHex32(DirectCast(rctFoundation.Fill, SolidColorBrush).Color).ToString("X"), ColorToHex32(DirectCast(rctMemory.Fill, SolidColorBrush).Color).ToString("X")))
        Param.Append(String.Format(" {0}={1}", INITIAL_STEP, Me.sldStep.Value))
        ' GetFlag's strings are what SetFlag restores in the new instance.
        Param.Append(String.Format(" {0}={1}", INITIAL_VISIBLE, Me.FamilyChecker.GetFlag))
        Param.Append(String.Format(" {0}={1}", INITIAL_SWITCH, Me.OptionChecker.GetFlag))
        Param.Append(String.Format(" {0}=""{1}""", INITIAL_QUERY, Me.txtQuery.Text))
        ' The entry assembly's file is started as a separate process with this argument string; it
        ' does not depend on this window afterwards.
        Process.Start(System.Reflection.Assembly.GetEntryAssembly.Location, Param.ToString)
    End Sub

    ''' <summary>
    ''' 現在の色名称を検索処理に送り込むユーティリティです。
    ''' </summary>
    Private Sub btnSearchOrder_Click(sender As Object, e As RoutedEventArgs) Handles btnSearchOrder.Click
        ' The status text becomes the query and is searched at once. SelectAll lets the next
        ' keystroke replace it.
        Me.txtQuery.Text = btnOutputStatus.Content.ToString
        Keyboard.Focus(Me.txtQuery)
        Me.txtQuery.SelectAll()
    End Sub

    ''' <summary>
    ''' 送信ウィンドウを表示します。<br />
    ''' ウインドウハンドルを取得するためApp.xamlは不適切です。<br />
    ''' </summary>
    Private Sub btnSender_Click(sender As Object, e As RoutedEventArgs) Handles btnSender.Click
        ' The Static local keeps one exporter window across clicks. A new one is made only when
        ' none exists or the previous one is not visible; otherwise the existing one is brought to
        ' the front. It shares EditColor, so it follows live edits.
        Static Senders As WindowExporter = Nothing
        If Senders Is Nothing OrElse Not Senders.IsVisible Then
            Senders = New WindowExporter
            Senders.DataContext = Me.EditColor
            Senders.Show()
        Else
            Senders.Activate()
        End If
    End Sub

#End Region

#Region "出力配色へ"

    ''' <summary>
    ''' 以下の処理には以下を参考にしました。<br />
    '''  System.Drawing.Color.ToArgb()<br />
    '''  http://referencesource.microsoft.com/#System.Drawing/commonui/System/Drawing/Color.cs
    ''' </summary>
    Private Sub OutputButton(text As String)
        ' The first output child always shows the raw text: a colour name or a "#AARRGGBB" string.
        DirectCast(Me.wppOutput.Children(0), Button).Content = text
        Dim Known As System.Drawing.KnownColor
        Dim Marge As System.Drawing.Color
        ' Enum.TryParse here is case-sensitive, so "Red" yields KnownColor.Red, while "red" or a
        ' hex string falls back to EditColor's ARGB. A known colour makes ToHtml below produce its
        ' name.
        If [Enum].TryParse(text, Known) Then
            Marge = System.Drawing.Color.FromKnownColor(Known)
        Else
            Marge = System.Drawing.Color.FromArgb(EditColor.A, EditColor.R, EditColor.G, EditColor.B)
        End If
        ' Placeholders {0}–{3} are A, R, G and B as bytes, and {4}–{7} are the same channels
        ' divided by 255 (A 128 gives about 0.502). {8}–{12} are H, S, V, S100 and V100, {13} is
        ' ToHtml in lower case, and {14} is the packed ARGB integer. For example, "rgb({1}, {2},
        ' {3})" gives "rgb(255, 128, 0)".
        Dim UnionValues() As Object = {
            EditColor.A, EditColor.R, EditColor.G, EditColor.B,
            EditColor.A / &HFF, EditColor.R / &HFF, EditColor.G / &HFF, EditColor.B / &HFF,
            EditColor.H, EditColor.S, EditColor.V, EditColor.S100, EditColor.V100,
            System.Drawing.ColorTranslator.ToHtml(Marge).ToLower, Marge.ToArgb 'GDI+カラーベース導入
        }
        ' Every child is cast to Button. Only children whose Tag is above -1 are reformatted,
        ' using the OutputFormat entry that the Tag indexes.
        For Each Item As Button In Me.wppOutput.Children
            If Item.Tag > -1 Then Item.Content = String.Format(Me.OutputFormat(Item.Tag).Format, UnionValues)
        Next
    End Sub

    ''' <summary>
    ''' 出力配色ボタンをクリックされたとき、そのボタンを対象にしてコピー処理を行います。
    ''' </summary>
    Private Sub OutputButton_Click(sender As Object, e As RoutedEventArgs)
        ' The clicked output button's text is what gets copied.
        Dim TargetButton As Button = e.Source
        Try
            ' Setting the clipboard can throw, for example while another process holds it; the
            ' error is shown instead of propagating.
            Clipboard.SetDataObject(TargetButton.Content.ToString)
        Catch ex As Exception
            MessageBox.Show($"クリップボードへのコピーで例外が発生しました。{vbCrLf & vbCrLf}" & ex.Message, Me.Title, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

End Class
