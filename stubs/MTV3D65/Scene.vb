' A plain stand-in for the MTV3D65 engine: it draws nothing. Meshes keep their position and
' rotation and carry what is attached to them; the camera and render surfaces keep nothing.

Public Enum CONST_TV_NODETYPE
    TV_NODETYPE_MESH = 1
End Enum

Public Enum CONST_TV_LIGHTINGMODE
    TV_LIGHTING_DEFAULT = 0
End Enum

Public Class TVScene

    ' The meshes that this scene created; a mesh's index is its place here.
    Friend ReadOnly Meshes As New List(Of TVMesh)
    Private ReadOnly mCamera As New TVCamera

    Public Function CreateMeshBuilder(Optional ByVal sName As String = "") As TVMesh
        Dim mesh As New TVMesh(Me)
        Meshes.Add(mesh)
        Return mesh
    End Function

    Public Function CreateRenderSurface(ByVal iWidth As Integer, ByVal iHeight As Integer) As TVRenderSurface
        Return New TVRenderSurface
    End Function

    Public Function GetCamera() As TVCamera
        Return mCamera
    End Function

End Class

Public Class TVCamera

    Public Sub SetViewFrustum(ByVal fFOV As Single, ByVal fFarPlane As Single)
    End Sub

    Public Sub MoveRelative(ByVal x As Single, ByVal y As Single, ByVal z As Single)
    End Sub

    Public Sub SetLookAt(ByVal x As Single, ByVal y As Single, ByVal z As Single)
    End Sub

End Class

Public Class TVRenderSurface

    Public Sub StartRender()
    End Sub

    Public Sub EndRender()
    End Sub

End Class

Public Class TVMesh

    Private ReadOnly mScene As TVScene
    ' While attached, the position is the offset from the parent in the parent's own frame.
    Private mParent As TVMesh
    Private mPosition As TV_3DVECTOR
    ' Radians about x, y and z.
    Private ReadOnly mRotation(2) As Double

    Friend Sub New(ByVal scene As TVScene)
        mScene = scene
    End Sub

    Public Sub SetRotation(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        mRotation(0) = x * AngleUnit : mRotation(1) = y * AngleUnit : mRotation(2) = z * AngleUnit
    End Sub

    Public Sub RotateX(ByVal fAngle As Single)
        mRotation(0) += fAngle * AngleUnit
    End Sub

    Public Sub RotateY(ByVal fAngle As Single)
        mRotation(1) += fAngle * AngleUnit
    End Sub

    Public Sub RotateZ(ByVal fAngle As Single)
        mRotation(2) += fAngle * AngleUnit
    End Sub

    Public Sub SetPosition(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        mPosition = New TV_3DVECTOR(x, y, z)
    End Sub

    ''' <summary>
    ''' Where the mesh is in the world, carried by the mesh it is attached to.
    ''' </summary>
    Public Function GetPosition() As TV_3DVECTOR
        If mParent Is Nothing Then Return mPosition
        Dim parentPos As TV_3DVECTOR = mParent.GetPosition()
        Dim offset As TV_3DVECTOR = mParent.ToWorld(mPosition)
        Return New TV_3DVECTOR(parentPos.x + offset.x, parentPos.y + offset.y, parentPos.z + offset.z)
    End Function

    ''' <summary>
    ''' Moves the mesh along its own rotated axes.
    ''' </summary>
    Public Sub MoveRelative(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Dim v As TV_3DVECTOR = ToWorld(New TV_3DVECTOR(x, y, z))
        mPosition = New TV_3DVECTOR(mPosition.x + v.x, mPosition.y + v.y, mPosition.z + v.z)
    End Sub

    ''' <summary>
    ''' Attaches to the mesh of that index in the same scene, or, for any other node type, detaches
    ''' where the mesh stands.
    ''' </summary>
    Public Sub AttachTo(ByVal eNodeType As CONST_TV_NODETYPE, ByVal iIndex As Integer, ByVal iSubIndex As Integer, _
                        Optional ByVal bKeepMatrix As Boolean = False, Optional ByVal bRemoveScale As Boolean = False)
        Dim world As TV_3DVECTOR = GetPosition()
        mParent = Nothing
        mPosition = world
        If eNodeType = CONST_TV_NODETYPE.TV_NODETYPE_MESH Then
            mParent = mScene.Meshes(iIndex)
            Dim parentPos As TV_3DVECTOR = mParent.GetPosition()
            mPosition = mParent.FromWorld(New TV_3DVECTOR(world.x - parentPos.x, world.y - parentPos.y, world.z - parentPos.z))
        End If
    End Sub

    ' The rotation turns about z first, then x, then y.
    Private Function ToWorld(ByVal v As TV_3DVECTOR) As TV_3DVECTOR
        Return Turn(Turn(Turn(v, 2, mRotation(2)), 0, mRotation(0)), 1, mRotation(1))
    End Function

    Private Function FromWorld(ByVal v As TV_3DVECTOR) As TV_3DVECTOR
        Return Turn(Turn(Turn(v, 1, -mRotation(1)), 0, -mRotation(0)), 2, -mRotation(2))
    End Function

    ''' <summary>
    ''' Turns v by fAngle radians about axis 0 (x), 1 (y) or 2 (z).
    ''' </summary>
    Private Shared Function Turn(ByVal v As TV_3DVECTOR, ByVal iAxis As Integer, ByVal fAngle As Double) As TV_3DVECTOR
        Dim c As Double = Math.Cos(fAngle), s As Double = Math.Sin(fAngle)
        Select Case iAxis
            Case 0 : Return New TV_3DVECTOR(v.x, CSng(v.y * c - v.z * s), CSng(v.y * s + v.z * c))
            Case 1 : Return New TV_3DVECTOR(CSng(v.z * s + v.x * c), v.y, CSng(v.z * c - v.x * s))
            Case Else : Return New TV_3DVECTOR(CSng(v.x * c - v.y * s), CSng(v.x * s + v.y * c), v.z)
        End Select
    End Function

    Public Sub CreateSphere(ByVal fRadius As Single, ByVal iSlices As Integer, ByVal iStacks As Integer)
    End Sub

    Public Sub SetMaterial(ByVal iMaterial As Integer)
    End Sub

    Public Sub SetLightingMode(ByVal eMode As CONST_TV_LIGHTINGMODE)
    End Sub

    Public Sub SetTextureEx(ByVal iLayer As Integer, ByVal iTexture As Integer)
    End Sub

    Public Sub Render()
    End Sub

End Class

Public Class TVMathLibrary

    ''' <summary>
    ''' The point at fDistance from vCenter, turned by the horizontal angle about the y axis and by the
    ''' vertical angle out of the x-z plane.
    ''' </summary>
    Public Function MoveAroundPoint(ByVal vCenter As TV_3DVECTOR, ByVal fDistance As Single, ByVal fHorizontal As Single, ByVal fVertical As Single) As TV_3DVECTOR
        Dim h As Double = fHorizontal * AngleUnit, v As Double = fVertical * AngleUnit
        Return New TV_3DVECTOR(CSng(vCenter.x + fDistance * Math.Cos(v) * Math.Cos(h)), _
                               CSng(vCenter.y + fDistance * Math.Sin(v)), _
                               CSng(vCenter.z + fDistance * Math.Cos(v) * Math.Sin(h)))
    End Function

End Class
