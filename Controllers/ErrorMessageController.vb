Namespace ErrorMessageController.Interface.BusinessEntities

    ''' <summary>
    ''' A numbered message; PublicErrorDc is a format string.
    ''' </summary>
    Public Class cErrorMessage
        Public Property PublicErrorDc As String
    End Class

End Namespace

Namespace ErrorMessageController.Interface.Services

    Public Interface IErrorMessageService
        Function GetErrorMessage(ByVal errorNumber As Integer) As BusinessEntities.cErrorMessage
    End Interface

End Namespace
