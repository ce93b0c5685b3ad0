' Sets up lighting once, with no global ambient, specular lighting on, and one white directional
' light shining along negative z.
Imports MTV3D65

Module mLights

    Dim lEng As New TVLightEngine

    Public Sub InitLights()

        lEng.SetGlobalAmbient(0, 0, 0)
        lEng.SetSpecularLighting(True)


        Dim lightPosition As New TV_3DVECTOR

        lightPosition.z = 150

        Dim tvLight As New TV_LIGHT

        Dim nLight1 As Integer

        Dim lightDirection As New TV_3DVECTOR
        lightDirection.z = -1
        nLight1 = lEng.CreateDirectionalLight(lightDirection, 1, 1, 1)


        ' The light is read back, changed and stored again with SetLight, so the colors set below
        ' replace those given at creation.
        lEng.GetLight(nLight1, tvLight)

        tvLight.position = lightPosition

        tvLight.diffuse.a = 1 : tvLight.diffuse.r = 1 : tvLight.diffuse.g = 1 : tvLight.diffuse.b = 1
        tvLight.specular.a = 1 : tvLight.specular.r = 0.1 : tvLight.specular.g = 0.1 : tvLight.specular.b = 0.1
        tvLight.ambient.a = 1 : tvLight.ambient.r = 0.1 : tvLight.ambient.g = 0.1 : tvLight.ambient.b = 0.1

        tvLight.bManaged = False

        lEng.SetLight(nLight1, tvLight)

        lEng.SetLightProperties(nLight1, False, True, False)

    End Sub

    Public Sub UnloadLights()

        lEng = Nothing

    End Sub

End Module
