Option Explicit On

Imports MTV3D65
Imports System.Math

Public Class PlanetEngine
    'Handles to the 3D instance and mathematics functions
    Private mMathLib As TVMathLibrary = New TVMathLibrary
    Private mScene As TVScene = New TVScene
    Private mTVMain As TVEngine = New TVEngine

    Private mTexture As TVTextureFactory = New TVTextureFactory

    'Our internal body collection
    Private BodyCollection As Collection = New Collection()

    ''' <summary>
    ''' Deepest orbit level; it is only ever raised, never lowered.
    ''' </summary>
    Private mHeirarchyCount As Integer

    ''' <summary>
    ''' TickCount of the previous Update, in milliseconds; the difference is divided by 1000 to give
    ''' seconds.
    ''' </summary>
    Private lFrameTick As Long
    Private mMaterialIndex As Integer

    'Builder objects used to attach/move bodies
    Private mTempParent As TVMesh
    Private mTempChild As TVMesh

    ''' <summary>
    ''' BodyName is the Collection key, so a duplicate name throws when the body is added.
    ''' </summary>
    Public Sub AddBody(ByVal BodyName As String, ByVal BodyRadius As Single, ByVal BodySpin As Single, ByVal BodyAxisTilt As Single, _
                              ByVal BodyTexture As String, ByVal BodyNormal As String)
        'Here we create a planet object that will contain information/data about the body
        Dim Body As New Planet
        Dim iTexture As Integer
        Dim iNormalMap As Integer

        With Body
            'Set some initial values, sphere radius, base rotation
            .BodyName = BodyName
            .Radius = BodyRadius
            .Spin = BodySpin

            'Here we create a builder object that will be the foundation for how the sphere is to be built, we
            'create it in our "scene" so that it is properly managed by the 3D engine core
            .BodyMesh = mScene.CreateMeshBuilder(BodyName)
            .BodyMesh.CreateSphere(BodyRadius, 32, 32)
            ' Init must run first so this holds the created material instead of the default 0.
            .BodyMesh.SetMaterial(mMaterialIndex)
            .BodyMesh.SetLightingMode(CType(4, CONST_TV_LIGHTINGMODE))

            If BodyTexture <> "" Then
                ' Texture files are resolved relative to the application folder, and the file name
                ' doubles as the texture name.
                iTexture = mTexture.LoadTexture(My.Application.Info.DirectoryPath & "\" & BodyTexture, BodyTexture)
                .BodyMesh.SetTextureEx(130, iTexture)
            End If
            If BodyNormal <> "" Then
                iNormalMap = mTexture.LoadTexture(My.Application.Info.DirectoryPath & "\" & BodyNormal, BodyNormal)
                .BodyMesh.SetTextureEx(132, iNormalMap)
            End If

            'Set the static tilt so that it orbits correctly
            .BodyMesh.SetRotation(BodyAxisTilt, 0, 0)

            'Give the planet a default heirarchy status, it is assumed not to be a moon
            .HeirarchyIndex = 0

            'Add the body to the current system so that it can be accessed manually if needed
            BodyCollection.Add(Body, BodyName)
        End With
    End Sub

    ''' <summary>
    ''' The child level is copied from the parent's level at call time, so the parent's own orbit
    ''' must be set first. Both names must already be added, or the Collection lookup throws.
    ''' </summary>
    Public Sub SetBodyOrbit(ByVal BodyName As String, ByVal ParentName As String, ByVal OrbitEllipsScale As TV_3DVECTOR, _
                            ByVal OrbitSpeed As Single, ByVal OrbitRadius As Single, ByVal OrbitTilt As TV_3DVECTOR)
        Dim ParentBody As Planet = CType(BodyCollection.Item(ParentName), Planet)
        Dim ChildBody As Planet = CType(BodyCollection.Item(BodyName), Planet)

        'The child index should always be +1 from the index of the parent object
        ChildBody.HeirarchyIndex = (ParentBody.HeirarchyIndex + 1)

        'If this child object is higher than our heirarchy limit, raise the limit to this level
        If ChildBody.HeirarchyIndex > mHeirarchyCount Then mHeirarchyCount = ChildBody.HeirarchyIndex

        'Set the scale that stretches this objects orbit
        ChildBody.OrbitEllipseScale = OrbitEllipsScale

        ChildBody.OrbitSpeed = OrbitSpeed
        ChildBody.OrbitRadius = OrbitRadius
        ChildBody.OrbitAxisTilt = OrbitTilt

        'Set this components parent to the proper body
        ChildBody.ParentBody = ParentName
    End Sub

    ''' <summary>
    ''' Bodies are updated one hierarchy level at a time, parents before children, so each child is
    ''' placed around its parent's position from this frame. Spin must be non-zero for every body,
    ''' and OrbitSpeed for every orbiting body, or the angle becomes infinite.
    ''' </summary>
    Public Sub Update(ByVal sTimeStep As Single)

        Dim mRadVec As TV_3DVECTOR
        Dim vWorld As TV_3DVECTOR

        Dim planetOrbit As Single
        Dim planetSpin As Single

        ' Never assigned, so it stays a zero vector and MoveAroundPoint returns an offset from the
        ' origin, not a world position.
        Dim tempPos As TV_3DVECTOR

        'Here we need to figure out how much time has passed to get the movement speed of our planets
        Dim timePassed As Single = (mTVMain.TickCount() - lFrameTick) / 1000
        lFrameTick = mTVMain.TickCount

        'Loop through a single heirarchy level at a time to properly attach and render
        For y = 0 To mHeirarchyCount
            'Go through each planet/moon in THIS heirarchy level
            For x = 1 To BodyCollection.Count

                'Get the temp planet from the collection
                Dim tempPlanet As Planet = CType(BodyCollection.Item(x), Planet)

                'If this planet is in the proper heirarchy, go ahead with operations on it
                If tempPlanet.HeirarchyIndex = y Then

                    'Get the planet orbital revolution for this frame and also its spin for this frame
                    planetOrbit = ((360 / tempPlanet.OrbitSpeed) / 3600) * timePassed * sTimeStep
                    ' Degrees per second is 360 / period / 3600; Spin 10 with 0.5 s passed and
                    ' sTimeStep 100 gives 0.01 * 0.5 * 100 = 0.5 degrees.
                    planetSpin = ((360 / tempPlanet.Spin) / 3600) * timePassed * sTimeStep

                    'First we need to spin the planet and to "attach" any orbiting bodies to
                    '  anything that beneath it
                    tempPlanet.BodyMesh.RotateY(planetSpin)

                    'Orbit of Sol does not need this so we need to make sure we exclude Sol
                    If y <> 0 Then

                        'Now we need to yaw the object according to its orbit radius
                        tempPlanet.OrbitCurrentRotation += planetOrbit

                        'Move the mesh's (mock) position according to its current rotation
                        ' and orbital radius so we get the proper mRadVec so that we can
                        ' begin its shift
                        mRadVec = mMathLib.MoveAroundPoint(tempPos, tempPlanet.OrbitRadius, tempPlanet.OrbitCurrentRotation, 0)

                        'We need to properly stretch the orbit radius for some now non-circular objects
                        mRadVec.x *= tempPlanet.OrbitEllipseScale.x
                        mRadVec.y *= tempPlanet.OrbitEllipseScale.y
                        mRadVec.z *= tempPlanet.OrbitEllipseScale.z

                        'The planet is a child of its parent object so we simply treat it as
                        ' such and apply the "scale" needed to correctly displace it from its
                        ' parent object
                        vWorld = RotateOrbitalPlane(tempPlanet.ParentBody, tempPlanet.BodyName, mRadVec)
                        ' The position is set absolutely each frame, so a moon follows its planet
                        ' only because the planet was moved earlier in this same Update.
                        tempPlanet.BodyMesh.SetPosition(vWorld.x, vWorld.y, vWorld.z)

                    End If

                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' One pair of helper meshes is shared by every call, so calls must not overlap; Init must have
    ''' created them.
    ''' </summary>
    Private Function RotateOrbitalPlane(ByVal sParent As String, ByVal sChild As String, ByVal vNonRotatedPosition As TV_3DVECTOR) As TV_3DVECTOR
        Dim ParentBody As Planet = CType(BodyCollection.Item(sParent), Planet)
        Dim ChildBody As Planet = CType(BodyCollection.Item(sChild), Planet)

        ' Rotations are reset first so the tilt applied by the previous call does not build up.
        mTempParent.SetRotation(0, 0, 0)
        mTempChild.SetRotation(0, 0, 0)

        mTempParent.SetPosition(ParentBody.BodyMesh.GetPosition.x, ParentBody.BodyMesh.GetPosition.y, ParentBody.BodyMesh.GetPosition.z)
        mTempChild.SetPosition(ParentBody.BodyMesh.GetPosition.x, ParentBody.BodyMesh.GetPosition.y, ParentBody.BodyMesh.GetPosition.z)
        ' Only x and z of the offset are used, so the y ellipse scale and any y offset have no
        ' effect.
        mTempChild.MoveRelative(vNonRotatedPosition.x, 0, vNonRotatedPosition.z)
        mTempChild.AttachTo(CONST_TV_NODETYPE.TV_NODETYPE_MESH, 0, 0, True, False)
        mTempParent.RotateX(ChildBody.OrbitAxisTilt.x)
        mTempParent.RotateY(ChildBody.OrbitAxisTilt.y)
        mTempParent.RotateZ(ChildBody.OrbitAxisTilt.z)
        mTempChild.AttachTo(CType(99, CONST_TV_NODETYPE), 0, 0)

        'Return the new position
        Return mTempChild.GetPosition
    End Function

    Public Sub Init()
        'Create some builder objects so that we can use them later on to attach/move bodies
        mTempParent = mScene.CreateMeshBuilder("tempParent")
        mTempChild = mScene.CreateMeshBuilder("tempChild")

        'Create one material to use with all objects in this Engine instance
        Dim tempMaterial As New TVMaterialFactory
        mMaterialIndex = tempMaterial.CreateMaterial("planet")

        tempMaterial.SetAmbient(mMaterialIndex, 0.1, 0.1, 0.1, 1.0)
        tempMaterial.SetDiffuse(mMaterialIndex, 1.0, 1.0, 1.0, 1.0)
        tempMaterial.SetSpecular(mMaterialIndex, 0.1, 0.1, 0.1, 1.0)
        tempMaterial.SetEmissive(mMaterialIndex, 0.0, 0.0, 0.0, 1.0)
    End Sub

    Public Sub Render()
        ' Collection indexes start at 1.
        For x = 1 To BodyCollection.Count
            BodyCollection.Item(x).BodyMesh.Render()
        Next
    End Sub

    ''' <summary>
    ''' After this, any further call on the instance dereferences Nothing.
    ''' </summary>
    Public Sub Unload()
        'Release OCX control refs
        mMathLib = Nothing
        mScene = Nothing
        mTVMain = Nothing
        mTexture = Nothing
        BodyCollection = Nothing
    End Sub

    ''' <summary>
    ''' Each non-blank line is one body: name, radius, spin, axis tilt, texture, normal map, and for a
    ''' body that orbits another: parent, ellipse scale x, y, z, orbit speed, orbit radius, orbit tilt
    ''' x, y, z. Fields are separated by commas; Val reads numbers with a dot whatever the culture.
    ''' </summary>
    Public Sub LoadPlanetarySystem(ByVal sFilePath As String)
        Dim vScale As TV_3DVECTOR
        Dim vTilt As TV_3DVECTOR

        For Each sLine As String In IO.File.ReadAllLines(sFilePath)
            If sLine.Trim = "" Then Continue For
            Dim f() As String = sLine.Split(","c)

            AddBody(f(0).Trim, Val(f(1)), Val(f(2)), Val(f(3)), f(4).Trim, f(5).Trim)

            If f.Length > 6 Then
                vScale.x = Val(f(7)) : vScale.y = Val(f(8)) : vScale.z = Val(f(9))
                vTilt.x = Val(f(12)) : vTilt.y = Val(f(13)) : vTilt.z = Val(f(14))
                SetBodyOrbit(f(0).Trim, f(6).Trim, vScale, Val(f(10)), Val(f(11)), vTilt)
            End If
        Next
    End Sub
End Class
