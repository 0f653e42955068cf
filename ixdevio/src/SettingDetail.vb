''' <summary>
''' Describes one named setting with a default, a minimum and a maximum of a single type T, and
''' hands its bounds to the UI interface as Decimal. It also reports whether fractional or negative
''' input is permitted, judged from the type and the lower bound.
''' </summary>
Public Class SettingDetail(Of T As {IComparable, IFormattable, IConvertible})
    Implements IUISettingDetail

    Public ReadOnly Property DefaultValue As T
    Public ReadOnly Property MaxValue As T
    Public ReadOnly Property MinValue As T

    Public ReadOnly Property Name As String Implements IUISettingDetail.Name

    Public ReadOnly Property Description As String Implements IUISettingDetail.Description

    ''' <summary>
    ''' Arguments are stored as given; nothing checks that minValue is at most defaultValue or that
    ''' defaultValue is at most maxValue.
    ''' </summary>
    Public Sub New(name As String, defaultValue As T, minValue As T, maxValue As T, description As String)
        Me._Name = name

        Me._DefaultValue = defaultValue
        Me._MinValue = minValue
        Me._MaxValue = maxValue

        Me._Description = description

    End Sub

    ''' <summary>
    ''' option to get upper min value
    ''' </summary>
    Public ReadOnly Property MinValueDec As Decimal Implements IUISettingDetail.MinValueDec
        Get
            ' The conversion goes through IConvertible, so a Double or Single bound beyond
            ' Decimal's range raises OverflowException here.
            Return Convert.ToDecimal(MinValue)
        End Get
    End Property

    ''' <summary>
    ''' option to get upper max value
    ''' </summary>
    Public ReadOnly Property MaxValueDec As Decimal Implements IUISettingDetail.MaxValueDec
        Get
            Return Convert.ToDecimal(MaxValue)
        End Get
    End Property

    ''' <summary>
    ''' returns true if decimal places are allowed
    ''' </summary>
    Public ReadOnly Property AllowDecimals As Boolean Implements IUISettingDetail.AllowDecimals
        Get
            ' Only these three types count, so Integer or Long settings give False.
            Return GetType(T) Is GetType(Double) OrElse GetType(T) Is GetType(Single) OrElse GetType(T) Is GetType(Decimal)
        End Get
    End Property

    ''' <summary>
    ''' returns true if negatives are allowed
    ''' </summary>
    Public ReadOnly Property AllowNegative As Boolean Implements IUISettingDetail.AllowNegative
        Get
            ' Only the lower bound decides this: a minimum of -5 gives True, and a minimum of 0
            ' gives False.
            Return MinValueDec < 0
        End Get
    End Property

End Class
