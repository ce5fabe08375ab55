Friend Class IntStack

    Private _stack(1024) As Integer
    Private _SP As Integer = 0

    Public Sub New()
        _SP = 0 '# init with one item ("zero", "unset") so that stack is never "empty"
    End Sub

    Public Sub Push(ByVal Element As Integer)
        ' The index is raised before writing, so slot 0 is never pushed and Top reads 0 when
        ' empty. At most 1024 pushes fit.
        _SP += 1 : _stack(_SP) = Element
    End Sub

    Public Function Pop() As Integer
        Pop = _stack(_SP) : _SP -= 1
    End Function

    Public Function Top() As Integer
        Return _stack(_SP)
    End Function

    Public Function IsEmpty() As Boolean
        Return (_SP = 0)
    End Function

End Class
