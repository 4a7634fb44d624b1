Public Enum ValueTypes
    ''' <summary>
    ''' Empty comes first, so its value is 0 and it is the enum default.
    ''' </summary>
    Empty
    NumericValue
    StringValue
    BooleanValue
    SingleSelectValue
    MultiSelectValue
    DecimalValue
    ''' <summary>
    ''' Two Valued Numeric
    ''' </summary>
    TwoValuedNumeric
End Enum
