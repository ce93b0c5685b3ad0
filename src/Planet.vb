' Holds the state of one body: size, spin, parent name, orbit speed, radius, tilt, ellipse scale,
' current orbit angle and its mesh.
Imports MTV3D65

Public Class Planet

    Public BodyName As String

    Public Radius As Single
    Public Spin As Single
    Public SpinAxis As TV_3DVECTOR
    Public ParentBody As String
    Public OrbitSpeed As Single
    Public OrbitRadius As Single
    Public OrbitAxisTilt As TV_3DVECTOR
    Public OrbitEllipseScale As TV_3DVECTOR
    Public OrbitCurrentRotation As Single
    Public HeirarchyIndex As Integer
    Public BodyMesh As TVMesh

End Class
