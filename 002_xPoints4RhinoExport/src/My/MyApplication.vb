Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Describes this part's own assembly, as inside Rhino, whatever program hosts it.
        ''' </summary>
        Public Shadows ReadOnly Property Info As ApplicationServices.AssemblyInfo
            Get
                Return New ApplicationServices.AssemblyInfo(GetType(MyApplication).Assembly)
            End Get
        End Property

    End Class

End Namespace
