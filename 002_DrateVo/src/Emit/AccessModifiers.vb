Namespace Emit

    ''' <summary>
    ''' Access modifiers of a member.
    ''' </summary>
    Public Enum AccessModifiers As Integer
        ''' <summary>
        ''' Numbering starts at 1, so a zero default matches no named modifier.
        ''' </summary>
        [Private] = 1
        Family = 2
        [Assembly] = 3
        FamilyAndAssembly = 4
        FamilyOrAssembly = 5
        [Public] = 6
    End Enum

End Namespace
