''' <summary>
''' Exposes read-only details of a setting: its name, description, Decimal bounds, and whether
''' fractional or negative values are allowed.
''' </summary>
Public Interface IUISettingDetail

    ReadOnly Property Name As String
    ReadOnly Property Description As String
    ReadOnly Property MinValueDec As Decimal
    ReadOnly Property MaxValueDec As Decimal
    ReadOnly Property AllowDecimals As Boolean
    ReadOnly Property AllowNegative As Boolean

End Interface
