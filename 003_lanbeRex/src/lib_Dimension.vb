' Builds Rhino annotation objects: an aligned linear dimension between two points on a plane,
' extent dimensions for a bounding box, and a leader labelled with a curve's length.
' BoundingBoxDimensions calls LinearDimension once for each axis whose extent reaches the
' tolerance. CurveLengthDimension relies on lib_Curve.Plane to reject curves without a valid
' plane. Offsets and leader lengths scale with the style's TextHeight times DimensionScale, and
' each function returns Nothing on invalid input or error.
Option Explicit On
Option Infer Off
Option Strict On

Imports Rhino
Imports Rhino.Commands
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.Input
Imports Rhino.Input.Custom
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports torleRex
Imports Rh = Rhino
Imports Rg = Rhino.Geometry
Public NotInheritable Class lib_Dimension
  ''' <summary>
  ''' Projects both points and the dimension location onto ivPlane, then builds an aligned
  ''' dimension. When the projected points are not collinear, the dimension plane is rebuilt with X
  ''' along from-to and Y toward the location, so the text sits on the location side. Otherwise
  ''' ivPlane is used, and the original plane's X axis is always passed as the horizontal direction.
  ''' </summary>
  Public Shared Function LinearDimension(ivDimStyle As DocObjects.DimensionStyle,
                                         ivPlane As Geometry.Plane,
                                         ivPtFrom As Geometry.Point3d,
                                         ivPtTo As Geometry.Point3d,
                                         ivPtDimLocation As Geometry.Point3d) As Geometry.LinearDimension
    Try

      Dim vPlane As New Geometry.Plane(ivPlane)
      Dim vPlaneTopView As New Geometry.Plane(vPlane)

      Dim vPtFrom As New Geometry.Point3d(ivPtFrom)
      Dim vPtTo As New Geometry.Point3d(ivPtTo)
      Dim vPtDimLocation As New Geometry.Point3d(ivPtDimLocation)

      Dim vProjectionTransformation As Geometry.Transform = Geometry.Transform.PlanarProjection(vPlane)

      vPtFrom.Transform(vProjectionTransformation)
      vPtTo.Transform(vProjectionTransformation)
      vPtDimLocation.Transform(vProjectionTransformation)

      Dim vXAxis As Geometry.Vector3d = vPtTo - vPtFrom
      Dim vYAxis As Geometry.Vector3d = vPtDimLocation - vPtFrom

      ' And, unlike AndAlso, evaluates both Unitize calls, so both vectors are normalized before
      ' the cross product.
      If vXAxis.Unitize = True And
         vYAxis.Unitize = True Then

        Dim vZAxis As Geometry.Vector3d = Geometry.Vector3d.CrossProduct(vXAxis, vYAxis)
        ' A zero cross product means the location lies on the from-to line, so no plane can be
        ' built and ivPlane is kept.
        If vZAxis.Unitize = True Then vPlane = New Geometry.Plane(vPtFrom, vXAxis, vYAxis)


      End If


      Dim vLnkLinearDimension As Geometry.LinearDimension = Geometry.LinearDimension.Create(AnnotationType.Aligned,
                                                                          ivDimStyle,
                                                                          vPlane,
                                                                          vPlaneTopView.XAxis,
                                                                          vPtFrom,
                                                                          vPtTo,
                                                                          vPtDimLocation,
                                                                          0)

      Return vLnkLinearDimension


    Catch ex As Exception

    End Try
    Return Nothing
  End Function
  ''' <summary>
  ''' Returns up to three dimensions, one per box extent at least ivTolerance long. X runs along the
  ''' bottom edge and Y along the left edge, both at Z=0, and Z lies in the XZ plane at Y=0. Each
  ''' label sits 1.5 text heights outside its edge: TextHeight 2.5 and DimensionScale 1 give an
  ''' offset of 3.75. If any dimension is Nothing or invalid, the call returns Nothing rather than a
  ''' partial list.
  ''' </summary>
  Public Shared Function BoundingBoxDimensions(ivDimStyle As DocObjects.DimensionStyle,
                                               ivBBox As Geometry.BoundingBox,
                                               ivTolerance As Double) As List(Of Geometry.AnnotationBase)
    Try

      Dim vDims As New List(Of Geometry.AnnotationBase)

      Dim vLine As Geometry.Line
      Dim vLocBase As Geometry.Point3d
      Dim vDimLocation As Geometry.Point3d
      Dim vPlane As Geometry.Plane
      Dim vDim As Geometry.LinearDimension

      If ivBBox.Max.X - ivBBox.Min.X >= ivTolerance Then
        vLine = New Geometry.Line(New Geometry.Point3d(ivBBox.Min.X, ivBBox.Min.Y, 0), New Geometry.Point3d(ivBBox.Max.X, ivBBox.Min.Y, 0))
        vLocBase = lib_GeoMath.MidPoint(vLine)
        vDimLocation = New Geometry.Point3d(vLocBase.X, vLocBase.Y - (ivDimStyle.TextHeight * ivDimStyle.DimensionScale * 1.5), 0)

        vPlane = New Geometry.Plane(ivBBox.Min, Geometry.Vector3d.XAxis, Geometry.Vector3d.YAxis)
        vDim = lib_Dimension.LinearDimension(ivDimStyle, vPlane, vLine.From, vLine.To, vDimLocation)

        If vDim Is Nothing Then Exit Try
        If vDim.IsValid = False Then Exit Try
        vDims.Add(vDim)

      End If

      If ivBBox.Max.Y - ivBBox.Min.Y >= ivTolerance Then
        vLine = New Geometry.Line(New Geometry.Point3d(ivBBox.Min.X, ivBBox.Min.Y, 0), New Geometry.Point3d(ivBBox.Min.X, ivBBox.Max.Y, 0))
        vLocBase = lib_GeoMath.MidPoint(vLine)
        vDimLocation = New Geometry.Point3d(vLocBase.X - (ivDimStyle.TextHeight * ivDimStyle.DimensionScale * 1.5), vLocBase.Y, 0)

        vPlane = New Geometry.Plane(ivBBox.Min, Geometry.Vector3d.XAxis, Geometry.Vector3d.YAxis)
        vDim = lib_Dimension.LinearDimension(ivDimStyle, vPlane, vLine.From, vLine.To, vDimLocation)

        If vDim Is Nothing Then Exit Try
        If vDim.IsValid = False Then Exit Try
        vDims.Add(vDim)

      End If

      If ivBBox.Max.Z - ivBBox.Min.Z >= ivTolerance Then
        vLine = New Geometry.Line(New Geometry.Point3d(ivBBox.Min.X, 0, ivBBox.Min.Z), New Geometry.Point3d(ivBBox.Min.X, 0, ivBBox.Max.Z))
        vLocBase = lib_GeoMath.MidPoint(vLine)
        vDimLocation = New Geometry.Point3d(vLocBase.X - (ivDimStyle.TextHeight * ivDimStyle.DimensionScale * 1.5), 0, vLocBase.Z)

        vPlane = New Geometry.Plane(ivBBox.Min, Geometry.Vector3d.XAxis, Geometry.Vector3d.ZAxis)
        vDim = lib_Dimension.LinearDimension(ivDimStyle, vPlane, vLine.From, vLine.To, vDimLocation)

        If vDim Is Nothing Then Exit Try
        If vDim.IsValid = False Then Exit Try
        vDims.Add(vDim)
      End If


      Return vDims

    Catch ex As Exception
      lib_Message.ErrMsgBox(ex)
    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Builds a two-segment leader whose text is the curve length to three places, anchored at the
  ''' curve point nearest the top centre of ivBBox3d. The leader rises two text heights from that
  ''' point on whichever vertical side lies farther from the box centre, then bends by 45 degrees
  ''' for the same length. The points are built in world XY and mapped back with the reverse
  ''' plane-to-plane transform.
  ''' </summary>
  Public Shared Function CurveLengthDimension(ivDimStyle As DocObjects.DimensionStyle,
                                              ivRhCurve As DocObjects.RhinoObject,
                                              ivBBox3d As Geometry.BoundingBox,
                                              ivTolerance As Double) As Geometry.Leader
    Try
      Dim vCrv As Geometry.Curve = lib_Cast.Curve(ivRhCurve)
      If vCrv Is Nothing Then Exit Try

      Dim vCrvPlane As Geometry.Plane = lib_Curve.Plane(vCrv, ivTolerance)
      If vCrvPlane.IsValid = False Then Exit Try

      Dim vPtOnCrv As Geometry.Point3d
      Dim t0 As Double


      Dim vClosingPt As New Geometry.Point3d(ivBBox3d.Center.X, ivBBox3d.Center.Y, ivBBox3d.Max.Z)

      vCrv.ClosestPoint(vClosingPt, t0)
      vPtOnCrv = vCrv.PointAt(t0)

      Dim vLine_01 As New Geometry.Line(vPtOnCrv, Geometry.Vector3d.ZAxis, ivDimStyle.TextHeight * 2 * ivDimStyle.DimensionScale)
      Dim vVect As Geometry.Vector3d = Geometry.Vector3d.ZAxis
      vVect.Reverse()
      Dim vLine_02 As New Geometry.Line(vPtOnCrv, vVect, ivDimStyle.TextHeight * 2 * ivDimStyle.DimensionScale)


      ' Keeps the vertical segment pointing away from the box centre, so the leader stands outside
      ' the shape.
      If vLine_01.To.DistanceTo(ivBBox3d.Center) < vLine_02.To.DistanceTo(ivBBox3d.Center) Then
        vLine_01 = New Geometry.Line(vLine_02.From, vLine_02.To)
      End If

      ' The plane has its origin at the anchor, X along the vertical segment, and contains the
      ' curve start. Mapping it to world XY puts the anchor at the origin, which is why vPts(0) is
      ' Point2d.Origin.
      Dim vCrvToCrvPlane As New Geometry.Plane(vLine_01.From, vLine_01.To, vCrv.PointAtStart)
      Dim vTransformation As Geometry.Transform = Geometry.Transform.PlaneToPlane(vCrvToCrvPlane, Geometry.Plane.WorldXY) '<-- Converting points in 2D to calculate angles
      vCrv.Transform(vTransformation)
      vLine_01.Transform(vTransformation)

      vLine_02 = New Geometry.Line(vLine_01.To, Geometry.Vector3d.XAxis, ivDimStyle.TextHeight * 2 * ivDimStyle.DimensionScale)
      ' (2π)/8 is 45 degrees about world Z at the bend point, tilting the second segment that was
      ' laid along X.
      vTransformation = Geometry.Transform.Rotation((2 * System.Math.PI) / 8, vLine_02.From)
      vLine_02.Transform(vTransformation)

      Dim vPts(2) As Geometry.Point2d
      vPts(0) = Geometry.Point2d.Origin
      vPts(1) = New Geometry.Point2d(vLine_01.ToX, vLine_01.ToY)
      vPts(2) = New Geometry.Point2d(vLine_02.ToX, vLine_02.ToY)

      Dim vLeader As New Geometry.Leader

      vLeader.Points2D = vPts
      ' The length is taken from the transformed curve, and the plane-to-plane map between
      ' orthonormal planes is rigid, so the length is unchanged.
      vLeader.SetRichText(lib_Math.FormatNumber(vCrv.GetLength, 3), ivDimStyle)
      vLeader.ParentDimensionStyle = ivDimStyle

      vTransformation = Geometry.Transform.PlaneToPlane(Geometry.Plane.WorldXY, vCrvToCrvPlane)
      vLeader.Transform(vTransformation)

      Return vLeader
    Catch ex As Exception

    End Try
    Return Nothing
  End Function


End Class
