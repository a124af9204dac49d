Namespace [Interface].Services

    ''' <summary>
    ''' Translates between service and client entities. The care plan screen only takes it in.
    ''' </summary>
    Public Interface IEntityTranslatorService
    End Interface

    Public Class EntityTranslatorService
        Implements IEntityTranslatorService
    End Class

End Namespace
