Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's own resources: the images are files embedded in the assembly.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        ''' <summary>
        ''' The picture FormMain shows (Resources\quararexwv1.png).
        ''' </summary>
        Friend ReadOnly Property quararexwv1() As Global.System.Drawing.Bitmap
            Get
                Using stream = GetType(Resources).Assembly.GetManifestResourceStream("QuadeRia.quararexwv1.png"),
                      image = Global.System.Drawing.Image.FromStream(stream)
                    Return New Global.System.Drawing.Bitmap(image)
                End Using
            End Get
        End Property

    End Module
End Namespace
