Namespace My.Resources

    ''' <summary>
    ''' The images that the designers take from the program's resources (My/Resources.resx, files in
    ''' Resources/).
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Jallevex.DataBox2.MultiBox.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Private Function GetBitmap(name As String) As Global.System.Drawing.Bitmap
            Return New Global.System.Drawing.Bitmap(New Global.System.IO.MemoryStream(CType(ResourceManager.GetObject(name), Byte())))
        End Function

        Friend ReadOnly Property IMGS_ADD() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("IMGS_ADD")
            End Get
        End Property

        Friend ReadOnly Property IMGS_EDIT() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("IMGS_EDIT")
            End Get
        End Property

        Friend ReadOnly Property IMGS_DELETE() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("IMGS_DELETE")
            End Get
        End Property

        Friend ReadOnly Property DS3_48() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("DS3_48")
            End Get
        End Property
    End Module
End Namespace
