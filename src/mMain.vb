Imports MTV3D65

Module mMain

#Region "3D Variables and Set-up"
    ' These need to be declared with "New"
    ' so that we can set them to "Nothing" upon exit.
    ' Not having them as New in this module will confuse VB.NET.

    Dim tvMain As New TVEngine
    Dim tvSce As New TVScene
    Dim tvIn As New TVInputEngine

    Public SolarSystem As New PlanetEngine

#End Region

#Region "Main"
    ' Sub that will run when the app is started.
    ' This is a public function, best to have only one
    ' Main in your app, and put your app initialization here.
    ' Must be identical to this line in your modules:
    ' Public Sub Main()

    Public Sub Main()

        tvMain.DisplayFPS(True)
        ' From here on, angles such as 23.44 and the 60 field of view are in degrees.
        tvMain.SetAngleSystem(CONST_TV_ANGLE.TV_ANGLE_DEGREE)
        tvMain.SetFPUPrecision(True)

        tvMain.SetDebugMode(True, True)
        tvMain.SetDebugFile(Application.StartupPath & "\Engine Test Log.txt")
        tvMain.AllowMultithreading(True)
        tvMain.SetVSync(False)
        tvMain.SetSearchDirectory(Application.StartupPath)
        tvMain.SetWatermarkParameters(CONST_TV_WATERMARKPLACE.TV_WATERMARK_UPRIGHT, 0.5)

        ' Initialize in frmMain so
        ' start it up on that form
        tvMain.Init3DWindowed(frmMain.Handle.ToInt32)
        tvMain.SetAntialiasing(True, CONST_TV_MULTISAMPLE_TYPE.TV_MULTISAMPLE_16_SAMPLES)

        ' Initialize DirectInput with Mouse and Keyboard input
        tvIn.Initialize(True, True)

        SolarSystem.Init()

        SolarSystem.AddBody("earth", 6.3781, -24, 23.44, "", "")
        SolarSystem.AddBody("moon", 1.7374, -655.728, 1.5424, "", "")
        SolarSystem.AddBody("moon2", 3.7374, -655.728, 5.5424, "", "")
        SolarSystem.AddBody("moon3", 2.7374, -655.728, 9.5424, "", "")

        Dim orbitScale As TV_3DVECTOR
        orbitScale.x = 1 : orbitScale.y = 1 : orbitScale.z = 1
        Dim orbitTilt As TV_3DVECTOR

        ' Only "moon" gets an explicit orbit. orbitTilt is never assigned, so it is passed as all
        ' zeros.
        SolarSystem.SetBodyOrbit("moon", "earth", orbitScale, 655.728, 38.44, orbitTilt)

        tvSce.GetCamera.SetViewFrustum(60, 10000)
        ' The camera sits 60 units along z and looks back at the origin, inside the 10000 far
        ' plane.
        tvSce.GetCamera.MoveRelative(0, 0, 60)
        tvSce.GetCamera.SetLookAt(0, 0, 0)

        InitLights()
        InitEffects()

        ' Main runs from the form's Load event, so the form must be shown here before the loop
        ' starts. Under Mono, Visible is already True during Load, so it is cleared for Show to work.
        frmMain.Visible = False : frmMain.Show()

        MainLoop()

    End Sub

#End Region

#Region "Main Loop"
    ' This is the main loop of your app
    ' In this sub you should put:
    ' Render code
    ' Collision code
    ' Input code
    ' If you have several functions to run, put them here.
    ' Note: You can have several of these subs,
    ' as long as you have one of them running at startup.

    Public Sub MainLoop()

        ' Press the ESCAPE key to end
        Do Until tvIn.IsKeyPressed(CONST_TV_KEY.TV_KEY_ESCAPE)

            ' A constant is passed every frame rather than a measured elapsed time.
            SolarSystem.Update(100000)
            PreDrawEffects()
            tvMain.Clear()

            SolarSystem.Render()
            DrawEffects()

            ' send to front buffer
            tvMain.RenderToScreen()

            ' Must have this or app will lock!
            Application.DoEvents()

        Loop

        ' Unload ends the process, so nothing after this call runs.
        Unload()

    End Sub

#End Region

#Region "Unloading"

    Sub Unload()

        tvMain = Nothing
        tvSce = Nothing

        tvIn = Nothing

        ' This must run before the reference is cleared on the next line.
        SolarSystem.Unload()
        SolarSystem = Nothing

        UnloadEffects()
        UnloadLights()

        End

    End Sub

#End Region

End Module
