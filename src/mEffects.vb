' Adds a glow: each frame the solar system is rendered into a 256x256 surface that feeds the glow
' effect, which is then drawn over the frame.
Imports MTV3D65

Module mEffects

    Dim mGlowEffect As New TVGraphicEffect
    Dim rsGlow As TVRenderSurface

    Public Sub InitEffects()

        Dim tvSce As New TVScene

        rsGlow = tvSce.CreateRenderSurface(256, 256)
        mGlowEffect.InitGlowEffect(rsGlow)

        Dim glowColor As New TV_COLOR

        glowColor.r = 2 : glowColor.g = 2 : glowColor.b = 2 : glowColor.a = 1

        mGlowEffect.SetGlowParameters(glowColor, 0.5, 1.5)

    End Sub

    ''' <summary>
    ''' Must follow InitEffects, since rsGlow is Nothing until then, and must come before
    ''' DrawEffects so the glow is current.
    ''' </summary>
    Public Sub PreDrawEffects()

        rsGlow.StartRender()

        mMain.SolarSystem.Render()

        rsGlow.EndRender()

        mGlowEffect.UpdateGlow()

    End Sub

    Public Sub DrawEffects()

        mGlowEffect.DrawGlow()

    End Sub

    Public Sub UnloadEffects()

        mGlowEffect = Nothing
        rsGlow = Nothing

    End Sub

End Module
