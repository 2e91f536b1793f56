Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' 設定画面のツリーアイコン。絵が無いため、どれも 16×16 の空白の画像です。
    ''' </summary>
    Friend Module Resources

        Private Function Blank16() As System.Drawing.Bitmap
            Return New System.Drawing.Bitmap(16, 16)
        End Function

        Friend ReadOnly Property Home16() As System.Drawing.Bitmap
            Get
                Return Blank16()
            End Get
        End Property

        Friend ReadOnly Property BATCH16() As System.Drawing.Bitmap
            Get
                Return Blank16()
            End Get
        End Property

        Friend ReadOnly Property Mail16() As System.Drawing.Bitmap
            Get
                Return Blank16()
            End Get
        End Property

        Friend ReadOnly Property Xdw16() As System.Drawing.Bitmap
            Get
                Return Blank16()
            End Get
        End Property

        Friend ReadOnly Property Move16() As System.Drawing.Bitmap
            Get
                Return Blank16()
            End Get
        End Property

        Friend ReadOnly Property Copy16() As System.Drawing.Bitmap
            Get
                Return Blank16()
            End Get
        End Property

        Friend ReadOnly Property DeleteFile16() As System.Drawing.Bitmap
            Get
                Return Blank16()
            End Get
        End Property

        Friend ReadOnly Property Info16() As System.Drawing.Bitmap
            Get
                Return Blank16()
            End Get
        End Property

        Friend ReadOnly Property If16() As System.Drawing.Bitmap
            Get
                Return Blank16()
            End Get
        End Property
    End Module
End Namespace
