Imports System.IO
Imports System.Reflection

Public Class PlanetEngineTests

    ''' <summary>
    ''' Assert.Equal on Double rounds both sides to this many decimal places before comparing, so
    ''' 38.4403 and 38.44 count as equal.
    ''' </summary>
    Private Const Precision As Integer = 3

    ''' <summary>
    ''' Left at its default, so each component is 0; the tests pass it as the orbit tilt.
    ''' </summary>
    Private Shared ReadOnly NoTilt As TV_3DVECTOR
    ''' <summary>
    ''' An ellipse scale of 1 on every axis, which keeps the offset length equal to the orbit
    ''' radius, as the first test asserts.
    ''' </summary>
    Private Shared ReadOnly Round As New TV_3DVECTOR(1, 1, 1)

    ''' <summary>
    ''' The stub keeps AngleUnit in a shared module, so setting degrees here makes every mesh
    ''' rotation and MoveAroundPoint in the test read its angles as degrees.
    ''' </summary>
    Public Sub New()
        ' As mMain sets it up: angles in degrees.
        Call New TVEngine().SetAngleSystem(CONST_TV_ANGLE.TV_ANGLE_DEGREE)
    End Sub

    ' PlanetEngine keeps its bodies in a private Collection, and has no other way out.
    Private Shared Function Body(ByVal engine As PlanetEngine, ByVal name As String) As Planet
        ' If the field is renamed, GetField returns Nothing and every test fails here instead of
        ' at an assert.
        Dim bodies = CType(GetType(PlanetEngine).GetField("BodyCollection", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(engine), Collection)
        Return CType(bodies(name), Planet)
    End Function

    ''' <summary>
    ''' World-space offset of a body from its parent; GetPosition follows any attach chain, so a
    ''' moon of a moon is measured in world space.
    ''' </summary>
    Private Shared Function Offset(ByVal body As Planet, ByVal parent As Planet) As TV_3DVECTOR
        Dim p = body.BodyMesh.GetPosition, q = parent.BodyMesh.GetPosition
        Return New TV_3DVECTOR(p.x - q.x, p.y - q.y, p.z - q.z)
    End Function

    ''' <summary>
    ''' Euclidean length; (3, 4, 0) gives 5.
    ''' </summary>
    Private Shared Function Length(ByVal v As TV_3DVECTOR) As Double
        Return Math.Sqrt(v.x * v.x + v.y * v.y + v.z * v.z)
    End Function

    ' Job 2: each orbiting body moves around its parent's position of the same frame, a moon of a moon too.
    <Fact>
    Public Sub MoonsOrbitTheirParentsOfTheSameFrame()
        Dim engine As New PlanetEngine
        engine.Init()
        engine.AddBody("earth", 6.3781, -24, 23.44, "", "")
        engine.AddBody("moon", 1.7374, -655.728, 1.5424, "", "")
        engine.AddBody("moonlet", 0.5, -10, 0, "", "")
        engine.SetBodyOrbit("moon", "earth", Round, 655.728, 38.44, NoTilt)
        engine.SetBodyOrbit("moonlet", "moon", Round, 2, 5, NoTilt)
        ' Moving earth off the origin means a moon orbiting (0,0,0) instead of its parent would
        ' fail the length check.
        Body(engine, "earth").BodyMesh.SetPosition(10, 0, 0)

        ' Two frames show that the second update still measures from the parent's current
        ' position; the sleep lets the shared stopwatch behind TickCount advance between them.
        For frame = 1 To 2
            Threading.Thread.Sleep(20)
            engine.Update(100000)
            Assert.Equal(38.44, Length(Offset(Body(engine, "moon"), Body(engine, "earth"))), Precision)
            Assert.Equal(0, Body(engine, "moon").BodyMesh.GetPosition.y, Precision)
            Assert.Equal(5, Length(Offset(Body(engine, "moonlet"), Body(engine, "moon"))), Precision)
        Next
        ' Both angles must have grown, so neither orbit stood still.
        Assert.True(Body(engine, "moon").OrbitCurrentRotation > 0)
        Assert.True(Body(engine, "moonlet").OrbitCurrentRotation > 0)
    End Sub

    ' The orbit's shape: an ellipse scale stretches the offset along its axis, and a tilt about x turns
    ' the orbit out of the x-z plane.
    <Theory>
    <InlineData(2, 0)>
    <InlineData(1, 90)>
    Public Sub OrbitShapeFollowsEllipseScaleAndTilt(ByVal scaleX As Single, ByVal tiltX As Single)
        Dim engine As New PlanetEngine
        engine.Init()
        engine.AddBody("earth", 6.3781, -24, 0, "", "")
        engine.AddBody("moon", 1.7374, -655.728, 0, "", "")
        engine.SetBodyOrbit("moon", "earth", New TV_3DVECTOR(scaleX, 1, 1), 1.0E+12, 10, New TV_3DVECTOR(tiltX, 0, 0))
        ' So slow an orbit stays at 60 degrees.
        Body(engine, "moon").OrbitCurrentRotation = 60
        engine.Update(100000)

        ' The angle is read back after Update, not taken as 60, so a tiny advance does not break
        ' it. With (2, 0): x = 2·10·cos60 = 10, z = 8.660, y = 0; with (1, 90): x = 5, z ≈ 0, |y|
        ' = 8.660.
        Dim angle = Body(engine, "moon").OrbitCurrentRotation * Math.PI / 180, tilt = tiltX * Math.PI / 180
        Dim v = Offset(Body(engine, "moon"), Body(engine, "earth"))
        Assert.Equal(scaleX * 10 * Math.Cos(angle), v.x, Precision)
        Assert.Equal(10 * Math.Sin(angle) * Math.Cos(tilt), v.z, Precision)
        ' Only the size of y is checked, so either turn direction of the tilt passes.
        Assert.Equal(10 * Math.Sin(angle) * Math.Sin(tilt), Math.Abs(v.y), Precision)
    End Sub

    <Fact>
    Public Sub NameAddedTwiceOrParentNotAddedThrows()
        Dim engine As New PlanetEngine
        engine.Init()
        engine.AddBody("earth", 6.3781, -24, 23.44, "", "")
        ' ThrowsAny also accepts types derived from ArgumentException.
        Assert.ThrowsAny(Of ArgumentException)(Sub() engine.AddBody("earth", 1, -1, 0, "", ""))
        Assert.ThrowsAny(Of ArgumentException)(Sub() engine.SetBodyOrbit("earth", "sun", Round, 1, 1, NoTilt))
    End Sub

    ' Job 5: a file gives the same bodies and orbits as AddBody and SetBodyOrbit called line by line.
    <Fact>
    Public Sub LoadsBodiesAndOrbitsFromAFile()
        Dim file As String = Path.GetTempFileName()
        ' Fields follow AddBody's arguments, then the parent, scale x y z, speed, radius and tilt
        ' x y z; earth has no orbit fields and the blank line must be skipped.
        IO.File.WriteAllLines(file, {
            "earth, 6.3781, -24, 23.44, , ",
            "",
            "moon, 1.7374, -655.728, 1.5424, , , earth, 1, 1, 1, 655.728, 38.44, 0, 0, 0",
            "moonlet, 0.5, -10, 0, , , moon, 2, 1, 1, 3.5, 5, 0, 0, 90"})
        Dim engine As New PlanetEngine
        engine.Init()
        engine.LoadPlanetarySystem(file)
        IO.File.Delete(file)

        ' Earth has no parent and gets 0; moonlet, two links down, gets 2.
        Assert.Equal(0, Body(engine, "earth").HeirarchyIndex)
        Assert.Equal(6.3781F, Body(engine, "earth").Radius)
        Dim moonlet As Planet = Body(engine, "moonlet")
        Assert.Equal(2, moonlet.HeirarchyIndex)
        Assert.Equal("moon", moonlet.ParentBody)
        Assert.Equal(2.0F, moonlet.OrbitEllipseScale.x)
        Assert.Equal(3.5F, moonlet.OrbitSpeed)
        Assert.Equal(5.0F, moonlet.OrbitRadius)
        Assert.Equal(90.0F, moonlet.OrbitAxisTilt.z)
        Assert.Equal("earth", Body(engine, "moon").ParentBody)

        engine.Update(100000)
        Assert.Equal(38.44, Length(Offset(Body(engine, "moon"), Body(engine, "earth"))), Precision)
    End Sub

End Class
