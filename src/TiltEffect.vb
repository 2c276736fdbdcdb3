''' <summary>
''' Draws its element as a flat card tilted in space whose corners land on Pt1 (the top-left
''' corner), Pt2 (top-right), Pt3 (bottom-left) and Pt4 (bottom-right), each a fraction of the
''' element's size. The pixel shader TiltEffect.ps, assembled from TiltEffect.asm, does the warp
''' and leaves the pixels outside the card transparent.
''' </summary>
Public Class TiltEffect
    Inherits Effects.ShaderEffect

    ''' <summary>
    ''' The element's own rendering on sampler register s0. Its default, the implicit input, is
    ''' what Window1 wants, so nothing sets it.
    ''' </summary>
    Public Shared ReadOnly InputProperty As DependencyProperty = RegisterPixelShaderSamplerProperty("Input", GetType(TiltEffect), 0)

    ''' <summary>
    ''' The corners, in constant registers c0 to c3. The defaults are the element's own corners,
    ''' so the picture shows unchanged until a handle or an animation moves one.
    ''' </summary>
    Public Shared ReadOnly Pt1Property As DependencyProperty = DependencyProperty.Register("Pt1", GetType(Point), GetType(TiltEffect), New UIPropertyMetadata(New Point(0, 0), PixelShaderConstantCallback(0)))
    Public Shared ReadOnly Pt2Property As DependencyProperty = DependencyProperty.Register("Pt2", GetType(Point), GetType(TiltEffect), New UIPropertyMetadata(New Point(1, 0), PixelShaderConstantCallback(1)))
    Public Shared ReadOnly Pt3Property As DependencyProperty = DependencyProperty.Register("Pt3", GetType(Point), GetType(TiltEffect), New UIPropertyMetadata(New Point(0, 1), PixelShaderConstantCallback(2)))
    Public Shared ReadOnly Pt4Property As DependencyProperty = DependencyProperty.Register("Pt4", GetType(Point), GetType(TiltEffect), New UIPropertyMetadata(New Point(1, 1), PixelShaderConstantCallback(3)))

    '*******************************************************
    Public Sub New()
        PixelShader = New Effects.PixelShader With {.UriSource = New Uri("pack://application:,,,/TiltShaderEffect;component/TiltEffect.ps")}

        ' The callbacks only run when a value changes, so the defaults are pushed to the shader here.
        UpdateShaderValue(InputProperty)
        UpdateShaderValue(Pt1Property)
        UpdateShaderValue(Pt2Property)
        UpdateShaderValue(Pt3Property)
        UpdateShaderValue(Pt4Property)
    End Sub

End Class
