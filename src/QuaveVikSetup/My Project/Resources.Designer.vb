' My.Resources: the pictures of Resources.resx, read through one ResourceManager.
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuaveVik_Setup.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property _112_RightArrowShort_Green() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("112_RightArrowShort_Green"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
