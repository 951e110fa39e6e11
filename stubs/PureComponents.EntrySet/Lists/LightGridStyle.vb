' Stand-in for a Windows Forms control library that is not to be had here.
' Style classes of the result grid, with the properties the program's designer code sets.
Namespace PureComponents.EntrySet.Lists

    ''' <summary>The grid's look, made of one style per part of the grid.</summary>
    Public Class LightGridStyle
        Public Property BackgroundStyle As LightGridBackgroundStyle
        Public Property BandStyle As LightGridBandStyle
        Public Property ColumnHeaderStyle As LightGridColumnHeaderStyle
        Public Property FilterStyle As LightGridFilterStyle
        Public Property FxRowStyle As LightGridFxRowStyle
        Public Property GridHeaderStyle As LightGridHeaderStyle
        Public Property InsertStyle As LightGridInsertStyle
        Public Property ListNavigatorStyle As LightGridListNavigatorStyle
        Public Property ListStyle As LightGridListStyle
        Public Property RowHeaderStyle As LightGridRowHeaderStyle
        Public Property StatusRowStyle As LightGridStatusRowStyle
        Public Property TotalRowStyle As LightGridTotalRowStyle
    End Class

    Public Class LightGridBackgroundStyle
    End Class

    Public Class LightGridBandStyle
    End Class

    Public Class LightGridColumnHeaderStyle
    End Class

    Public Class LightGridFilterStyle
    End Class

    Public Class LightGridFxRowStyle
        Public Property FxForeColor As Color
    End Class

    ''' <summary>Style of the header line above the rows.</summary>
    Public Class LightGridHeaderStyle
        ''' <summary>Height of the header line in pixels.</summary>
        Public Property Height As Integer
    End Class

    Public Class LightGridInsertStyle
        Public Property LineColor As Color
    End Class

    Public Class LightGridListNavigatorStyle
    End Class

    Public Class LightGridListStyle
    End Class

    Public Class LightGridRowHeaderStyle
    End Class

    Public Class LightGridStatusRowStyle
    End Class

    Public Class LightGridTotalRowStyle
        Public Property Width As Integer
    End Class

End Namespace
