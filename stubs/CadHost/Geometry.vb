' Stand-in for the CAD host's Geometry API (Autodesk.AutoCAD.Geometry, or Teigha.Geometry when built
' with TEIGHA): points, vectors and the displacement matrices that move an entity.
#If TEIGHA Then
Namespace Teigha.Geometry
#Else
Namespace Autodesk.AutoCAD.Geometry
#End If

    Public Structure Vector3d
        Public ReadOnly X, Y, Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure

    Public Structure Point3d
        Public ReadOnly X, Y, Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure

    ''' <summary>Only displacements are needed here, so the matrix keeps just its offset.</summary>
    Public Structure Matrix3d
        Private ReadOnly Offset As Vector3d

        Private Sub New(offset As Vector3d)
            Me.Offset = offset
        End Sub

        Public Shared Function Displacement(vector As Vector3d) As Matrix3d
            Return New Matrix3d(vector)
        End Function

        Friend Function Apply(point As Point3d) As Point3d
            Return New Point3d(point.X + Offset.X, point.Y + Offset.Y, point.Z + Offset.Z)
        End Function
    End Structure
End Namespace
