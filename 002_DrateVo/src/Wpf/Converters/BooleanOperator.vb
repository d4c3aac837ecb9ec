Namespace Wpf.Converters

    ''' <summary>
    ''' Operator to combine boolean values.
    ''' </summary>
    Public Enum BooleanOperator As Integer
        ''' <summary>
        ''' Numbering starts at 1, so a zero default matches neither And nor Or.
        ''' </summary>
        [And] = 1
        [Or] = 2
    End Enum

End Namespace
