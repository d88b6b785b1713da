' Holds the validation message texts. Two of them match the ErrorMessage literals written directly
' on the request models.
Namespace Infrastructure

    Friend Module ModelReference

        ' Error messages.
        Friend Const ExceptionDataLengthExceeded As String = "The data provided exceeds the maximum length allowed."
        Friend Const ExceptionRequiredDataMissing As String = "Value not specified for required data."
        Friend Const ExceptionInvalidCharactersInData As String = "The data provided contains invalid characters."

    End Module

End Namespace
