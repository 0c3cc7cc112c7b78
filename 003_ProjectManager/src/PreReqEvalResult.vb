''' <summary>
''' Starts at 1, so PRFalse is 2 and PRTrue is 3. 0 is not a member.
''' </summary>
Public Enum PreReqEvalResult
    Indeterminate = 1  'Not all criteria are filled in correctly to allow enabling logic to run
    PRFalse
    PRTrue
End Enum
