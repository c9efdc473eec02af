' The images here are blank placeholders for the add-in's logo and title (Calrolix, Formタイトル):
' transparent bitmaps of the size the forms show them at.
Namespace My.Resources

    Friend Module Resources

        Friend ReadOnly Property logo() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(232, 29)
            End Get
        End Property

        Friend ReadOnly Property title() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(819, 147)
            End Get
        End Property

    End Module

End Namespace
