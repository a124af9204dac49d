Namespace [Interface]

    ''' <summary>
    ''' Event arguments carrying one value.
    ''' </summary>
    Public Class EventArgs(Of T)
        Inherits System.EventArgs

        ''' <summary>
        ''' Holds the value given to the constructor and cannot be replaced afterwards, although the
        ''' contents of a reference-type value can still change.
        ''' </summary>
        Private ReadOnly _data As T

        Public Sub New(ByVal data As T)
            _data = data
        End Sub

        Public ReadOnly Property Data() As T
            Get
                Return _data
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Event arguments carrying two values.
    ''' </summary>
    Public Class EventArgs(Of T1, T2)
        Inherits System.EventArgs

        ''' <summary>
        ''' Two values kept in the order given to the constructor; ShellForm raises ChangingCSUIArea
        ''' with a string and a Boolean through this type.
        ''' </summary>
        Private ReadOnly _data1 As T1
        Private ReadOnly _data2 As T2

        Public Sub New(ByVal data1 As T1, ByVal data2 As T2)
            _data1 = data1
            _data2 = data2
        End Sub

        Public ReadOnly Property Data1() As T1
            Get
                Return _data1
            End Get
        End Property

        Public ReadOnly Property Data2() As T2
            Get
                Return _data2
            End Get
        End Property
    End Class

End Namespace
