' Data types for a color search result list. ResultItem is a read-only record whose constructor
' fixes the search kind: nearness, name match or direct input. ResultTemplateSelector chooses a
' list template from that kind, and ColorNearnessSorter orders items by distance.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace SearchItems

    ''' <summary>
    ''' Fields are set only by the constructors; a default-constructed value has Search Nearness (0)
    ''' and Name Nothing.
    ''' </summary>
    Public Structure ResultItem
        '/ 検索区分
        Private _Search As SearchTypeID
        ReadOnly Property Search As SearchTypeID
            Get
                Return Me._Search
            End Get
        End Property

        '/ 色名
        Private _Name As String
        ReadOnly Property Name As String
            Get
                Return Me._Name
            End Get
        End Property

        '/ 色
        Private _Color As Color
        ReadOnly Property Color As Color
            Get
                Return Me._Color
            End Get
        End Property

        '/ 色区分
        Private _Type As ColorTypeFlag
        ReadOnly Property Type As ColorTypeFlag
            Get
                Return Me._Type
            End Get
        End Property

        '/ 近似値
        Private _Nearness As Double
        ReadOnly Property Nearness As Double
            Get
                Return Me._Nearness
            End Get
        End Property

        '/ 一致レベル
        Private _Level As MatchingLevel
        ReadOnly Property Level As MatchingLevel
            Get
                Return Me._Level
            End Get
        End Property

        '/ コンストラクタ(近似値検索用)
        Sub New(naming As String, coloring As Color, typing As ColorTypeFlag,
                distance As Double)
            Me._Search = SearchTypeID.Nearness

            Me._Name = naming
            Me._Color = coloring
            Me._Type = typing
            Me._Nearness = distance
            ' Nearness results carry no name match, so Level is Ignore.
            Me._Level = MatchingLevel.Ignore
        End Sub

        '/ コンストラクタ(色名検索用)
        Sub New(naming As String, coloring As Color, typing As ColorTypeFlag,
                matching As MatchingLevel)
            Me._Search = SearchTypeID.Name

            Me._Name = naming
            Me._Color = coloring
            Me._Type = typing
            Me._Level = matching
            ' Name results have no distance, so Nearness is 0.
            Me._Nearness = 0
        End Sub

        '/ コンストラクタ(直接入力用)
        Sub New(coloring As Color)
            Me._Search = SearchTypeID.DirectInput

            ' The name is the color's hex text, e.g. #FFFF0000 for red.
            Me._Name = coloring.ToString
            Me._Color = coloring
            Me._Type = ColorTypeFlag.Other
            Me._Level = MatchingLevel.Ignore
            Me._Nearness = 0
        End Sub
    End Structure

    '/ リスト項目に対するTemplateセレクタ
    Public Class ResultTemplateSelector
        Inherits DataTemplateSelector

        Public Overrides Function SelectTemplate(item As Object,
                                                 container As DependencyObject) As DataTemplate
            Dim Element As FrameworkElement
            Dim Value As ResultItem

            ' FindResource searches from the container up through the element tree and application
            ' resources; the item must be a ResultItem, since CType unboxes it.
            Element = TryCast(container, FrameworkElement)
            Value = CType(item, ResultItem)
            Select Case Value.Search
                Case SearchTypeID.Nearness
                    Return TryCast(Element.FindResource("ResultItemNearness"),
                                   DataTemplate)
                ' Direct input shares the name template.
                Case SearchTypeID.Name, SearchTypeID.DirectInput
                    Return TryCast(Element.FindResource("ResultItemName"),
                                   DataTemplate)
                Case Else
                    ' Reached only for values outside the three enum members.
                    Return Nothing
            End Select
        End Function

    End Class

    '/ 検索区分
    Public Enum SearchTypeID
        Nearness
        Name
        DirectInput
    End Enum

    '/ 色区分(各値が別のビット)
    <Flags>
    Public Enum ColorTypeFlag
        Unknown = 0
        MediaColor = 1
        WindowsSystemColor = 2
        DrawingColor = 4
        Other = 8
    End Enum

    '/ 一致レベル(Ignore のみ 0)
    Public Enum MatchingLevel
        ''' <summary>
        ''' Whole, Starts and Include take 1, 2 and 3.
        ''' </summary>
        Ignore = 0
        Whole
        Starts
        Include
    End Enum

    '/ 近似値の昇順(近い順)に並べる比較子
    Public Class ColorNearnessSorter
        Implements IComparer(Of ResultItem)

        Public Function Compare(x As ResultItem, y As ResultItem) As Integer _
                        Implements IComparer(Of ResultItem).Compare
            ' Double.CompareTo puts NaN before any number, and equal distances compare as 0.
            Return x.Nearness.CompareTo(y.Nearness)
        End Function
    End Class

End Namespace
