' A plain stand-in for the MTV3D65 engine: it draws nothing. Textures, materials, lights and the
' glow effect get indexes and keep what is read back; nothing is drawn with them.

Public Structure TV_LIGHT
    Public position As TV_3DVECTOR
    Public diffuse As TV_COLOR
    Public specular As TV_COLOR
    Public ambient As TV_COLOR
    Public bManaged As Boolean
End Structure

Public Class TVTextureFactory

    Private Shared mCount As Integer

    ''' <summary>
    ''' Gives a new texture index for a file that is there, and -1 for one that is not; the debug log
    ''' tells which.
    ''' </summary>
    Public Function LoadTexture(ByVal sFile As String, Optional ByVal sName As String = "") As Integer
        If Not File.Exists(sFile) Then
            Log("Texture not found: " & sFile)
            Return -1
        End If
        Log("Texture loaded: " & sFile)
        mCount += 1
        Return mCount
    End Function

End Class

Public Class TVMaterialFactory

    Private Shared mCount As Integer

    Public Function CreateMaterial(Optional ByVal sName As String = "") As Integer
        mCount += 1
        Return mCount
    End Function

    Public Sub SetAmbient(ByVal iMaterial As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
    End Sub

    Public Sub SetDiffuse(ByVal iMaterial As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
    End Sub

    Public Sub SetSpecular(ByVal iMaterial As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
    End Sub

    Public Sub SetEmissive(ByVal iMaterial As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
    End Sub

End Class

Public Class TVLightEngine

    ' The lights that this engine created; a light's index is its place here.
    Private ReadOnly mLights As New List(Of TV_LIGHT)

    Public Function CreateDirectionalLight(ByVal vDirection As TV_3DVECTOR, ByVal r As Single, ByVal g As Single, ByVal b As Single) As Integer
        Dim light As New TV_LIGHT
        light.diffuse.r = r : light.diffuse.g = g : light.diffuse.b = b : light.diffuse.a = 1
        mLights.Add(light)
        Return mLights.Count - 1
    End Function

    Public Sub GetLight(ByVal iLight As Integer, ByRef light As TV_LIGHT)
        light = mLights(iLight)
    End Sub

    Public Sub SetLight(ByVal iLight As Integer, ByVal light As TV_LIGHT)
        mLights(iLight) = light
    End Sub

    Public Sub SetGlobalAmbient(ByVal r As Single, ByVal g As Single, ByVal b As Single)
    End Sub

    Public Sub SetSpecularLighting(ByVal bOn As Boolean)
    End Sub

    Public Sub SetLightProperties(ByVal iLight As Integer, ByVal bManaged As Boolean, ByVal bCastShadows As Boolean, ByVal bLightmaps As Boolean)
    End Sub

End Class

Public Class TVGraphicEffect

    Public Sub InitGlowEffect(ByVal surface As TVRenderSurface)
    End Sub

    Public Sub SetGlowParameters(ByVal color As TV_COLOR, ByVal fGlow As Single, ByVal fBlur As Single)
    End Sub

    Public Sub UpdateGlow()
    End Sub

    Public Sub DrawGlow()
    End Sub

End Class
