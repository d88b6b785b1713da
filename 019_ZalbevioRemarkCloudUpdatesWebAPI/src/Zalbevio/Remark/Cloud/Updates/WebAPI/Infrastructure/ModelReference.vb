' Holds the validation error texts as constants visible only within this assembly, for reuse
' wherever those messages are needed.
Imports Zalbevio.Remark.Cloud.Updates.WebAPI.Models
Namespace Global.Zalbevio.Remark.Cloud.Updates.WebAPI.Infrastructure
    Friend Module ModelReference
        Friend Const ExceptionRequiredDataMissing As String = "Value not specified for required data."
        Friend Const ExceptionDataLengthExceeded As String = "The data provided exceeds the maximum length allowed."
        Friend Const ExceptionInvalidCharactersInData As String = "The data provided contains invalid characters."
    End Module
End Namespace
