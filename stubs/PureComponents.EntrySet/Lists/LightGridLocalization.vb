' Stand-in for a Windows Forms control library that is not to be had here.
' Localization and image-resource classes of the result grid, with the properties the
' program's designer code sets.
Namespace PureComponents.EntrySet.Lists

    ''' <summary>Texts of the grid, one part per area.</summary>
    Public Class LightGridLocalization
        Public Property EditorValidation As LightGridLocalizationEditorValidation
        Public Property FilterMenu As LightGridLocalizationFilterMenu
        Public Property FilterRow As LightGridLocalizationFilterRow
        Public Property ListNavigatorRow As LightGridLocalizationListNavigatorRow
        Public Property TotalRow As LightGridLocalizationTotalRow
    End Class

    Public Class LightGridLocalizationEditorValidation
    End Class

    Public Class LightGridLocalizationFilterMenu
        Public Property FxRow As String
    End Class

    Public Class LightGridLocalizationFilterRow
    End Class

    Public Class LightGridLocalizationListNavigatorRow
    End Class

    Public Class LightGridLocalizationTotalRow
    End Class

    ''' <summary>Images of the grid (the designer assigns an empty one).</summary>
    Public Class LightGridImageResources
    End Class

End Namespace
