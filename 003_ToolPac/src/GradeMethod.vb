''' <summary>How a grade value is expressed: Percent is rise over run times 100.</summary>
Public Enum GradeMethod
    Percent
End Enum
