' Stands for the two StringResources keys that the code reads and no designer piece declares
' (texts in StringResources.resx).
Namespace My.Resources

    Partial Public Class StringResources

        Public Shared ReadOnly Property eCloudColumnaUbicacion() As String
            Get
                Return ResourceManager.GetString("eCloudColumnaUbicacion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MicrofonosE() As String
            Get
                Return ResourceManager.GetString("MicrofonosE", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
