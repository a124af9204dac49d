Namespace SystemParameterController.Interface.BusinessEntities

    ''' <summary>
    ''' Holds one parameter's value as an Integer, read by name through GetSystemParameter.
    ''' </summary>
    Public Class cSystemParameter
        Public Property IntegerValue As Integer
    End Class

End Namespace

Namespace SystemParameterController.Interface.Services

    Public Interface ISystemParameterService
        Function GetSystemParameter(ByVal name As String) As BusinessEntities.cSystemParameter
    End Interface

End Namespace
