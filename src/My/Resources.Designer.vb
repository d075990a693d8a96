Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>Strongly typed access to the images of Resources.resx (blank placeholders).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Private Function GetBitmap(ByVal name As String) As Global.System.Drawing.Bitmap
            Return CType(ResourceManager.GetObject(name), Global.System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property CircleArrowDown_ISHC_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("CircleArrowDown_ISHC_16x16")
            End Get
        End Property
        Friend ReadOnly Property CircleArrowLeft_ISHC_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("CircleArrowLeft_ISHC_16x16")
            End Get
        End Property
        Friend ReadOnly Property CircleArrowRight_ISHC_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("CircleArrowRight_ISHC_16x16")
            End Get
        End Property
        Friend ReadOnly Property CircleArrowUp_ISHC_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("CircleArrowUp_ISHC_16x16")
            End Get
        End Property
        Friend ReadOnly Property CircleArrowDown_ISHC_24x24() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("CircleArrowDown_ISHC_24x24")
            End Get
        End Property
        Friend ReadOnly Property CircleArrowLeft_ISHC_24x24() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("CircleArrowLeft_ISHC_24x24")
            End Get
        End Property
        Friend ReadOnly Property CircleArrowRight_ISHC_24x24() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("CircleArrowRight_ISHC_24x24")
            End Get
        End Property
        Friend ReadOnly Property CircleArrowUp_ISHC_24x24() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("CircleArrowUp_ISHC_24x24")
            End Get
        End Property
        Friend ReadOnly Property GeomImport_FromEditor_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("GeomImport_FromEditor_16x16")
            End Get
        End Property
        Friend ReadOnly Property GeomImport_Structured_FromDwg_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("GeomImport_Structured_FromDwg_16x16")
            End Get
        End Property
        Friend ReadOnly Property GeomImport_Structured_FromEditor_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("GeomImport_Structured_FromEditor_16x16")
            End Get
        End Property
        Friend ReadOnly Property GeomImport_Structured_FromXTP_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("GeomImport_Structured_FromXTP_16x16")
            End Get
        End Property
        Friend ReadOnly Property SAVEAS_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("SAVEAS_16x16")
            End Get
        End Property
        Friend ReadOnly Property SAVE_16x16() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("SAVE_16x16")
            End Get
        End Property
    End Module
End Namespace
