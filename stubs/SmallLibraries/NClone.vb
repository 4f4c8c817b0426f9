' Stand-in for NClone (deep object-graph cloning): hands the copy on to the DeepCloner package.

Namespace NClone

    Public Class Clone

        Public Shared Function ObjectGraph(Of T)(source As T) As T
            Return source.DeepClone()
        End Function

    End Class

End Namespace
