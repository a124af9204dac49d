Namespace Library.Common.Utility

    ''' <summary>
    ''' A component the screens create; it holds nothing yet.
    ''' </summary>
    Public Class WICExtender
        Inherits Component

        Public Sub New()
        End Sub

    End Class

End Namespace
