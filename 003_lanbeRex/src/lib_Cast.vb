' Converts Rhino document objects or bare geometry into typed RhinoCommon geometry, usually
' handing back a duplicate so callers can edit the result without touching the source. Most kinds
' come in two overloads: one reads a RhinoObject's Geometry, the other casts a GeometryBase
' directly. Every function wraps its work in a Try block with an empty Catch, so a null argument,
' a mismatched geometry kind or any thrown error ends in Nothing (or a default value) rather than
' an exception. A few functions build or look up rather than cast: merging surfaces into one Brep,
' reading a two-point line from a curve, and searching the document's instance definition table.
Imports System.Runtime.InteropServices
Imports Rhino
Imports Rhino.ApplicationSettings
Imports Rhino.Collections
Imports Rhino.Commands
Imports Rhino.Display
Imports Rhino.DocObjects
Imports Rhino.DocObjects.Tables
Imports Rhino.FileIO
Imports Rhino.Geometry
Imports Rhino.Input
Imports Rhino.Runtime
Imports Rhino.UI
Imports Rhino.UI.Dialogs

Imports System.Windows
#If (RC8 = 0) Then
Imports System.Windows.Forms
#Else
Imports Rhino.UI.ControlExtensions
#End If

''' <summary>
''' Holds only shared functions and no fields, so calls need no instance, share no state and can run
''' in any order.
''' </summary>
Public NotInheritable Class lib_Cast

#Region "METHODS"

    ''' <summary>
    ''' Duplicate gives a separate copy of the annotation; for geometry that is not an annotation
    ''' the TryCast yields Nothing, calling Duplicate on it throws, and the empty Catch turns that
    ''' into a Nothing result, the pattern most functions below follow.
    ''' </summary>
    Public Shared Function Annotation(ivRhObj As RhinoObject) As AnnotationBase
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, AnnotationBase).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same cast-then-copy steps as the RhinoObject overload, for geometry not read from a document
    ''' object.
    ''' </summary>
    Public Shared Function Annotation(ivGeoObj As GeometryBase) As AnnotationBase
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, AnnotationBase).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' DuplicateBrep copies the brep so edits to the result leave the document object unchanged; an
    ''' extrusion is not a Brep, so it gives Nothing here rather than being converted.
    ''' </summary>
    Public Shared Function Brep(ivRhObj As Rhino.DocObjects.RhinoObject) As Brep
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Brep).DuplicateBrep()
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Brep(ivGeoObj As GeometryBase) As Brep
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Brep).DuplicateBrep()
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns each surface into a one-face brep and merges them within ivTolerance into one brep;
    ''' for example three surfaces give three one-face breps passed together to MergeBreps.
    ''' </summary>
    Public Shared Function Brep(ivSrfList As List(Of Rhino.Geometry.Surface), ivTolerance As Double) As Brep
        Try
            If ivSrfList IsNot Nothing Then
                Dim breps = New List(Of Brep)
                For i As Integer = 0 To ivSrfList.Count - 1
                    Dim brep_face = Rhino.Geometry.Brep.CreateFromSurface(ivSrfList.Item(i))
                    ' Exit Function returns the function's default, Nothing, so if the second of
                    ' three surfaces fails, the first face is discarded and the whole call fails.
                    If brep_face Is Nothing Then Exit Function
                    breps.Add(brep_face)
                Next
                ' If MergeBreps returns Nothing, DuplicateBrep throws and the Catch yields
                ' Nothing.
                Dim mergedBreps = Rhino.Geometry.Brep.MergeBreps(breps, ivTolerance)
                Return mergedBreps.DuplicateBrep()
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same cast-and-duplicate steps for a brep loop; any other kind ends in Nothing.
    ''' </summary>
    Public Shared Function BrepLoop(ivRhObj As Rhino.DocObjects.RhinoObject) As BrepLoop
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, BrepLoop).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function BrepLoop(ivGeoObj As GeometryBase) As BrepLoop
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, BrepLoop).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' DuplicateCurve copies any curve subtype, such as a LineCurve or NurbsCurve, keeping its
    ''' concrete kind.
    ''' </summary>
    Public Shared Function Curve(ivRhObj As Rhino.DocObjects.RhinoObject) As Curve
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Curve).DuplicateCurve
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Curve(ivGeoObj As GeometryBase) As Curve
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Curve).DuplicateCurve
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Wraps the polyline's points in a PolylineCurve so a Polyline, which is a point list rather
    ''' than a Curve, can be returned as one; DuplicateCurve then hands back a copy of that new
    ''' curve.
    ''' </summary>
    Public Shared Function Curve(ivPolyline As Polyline) As Curve
        Try
            Dim plCurve = New Rhino.Geometry.PolylineCurve(ivPolyline)
            Return plCurve.DuplicateCurve()
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies a detail view's geometry; non-detail objects give Nothing through the failed
    ''' Duplicate call.
    ''' </summary>
    Public Shared Function Detail(ivRhObj As RhinoObject) As DetailView
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, DetailView).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Detail(ivGeoObj As GeometryBase) As DetailView
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.DetailView).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' An extrusion is copied as an extrusion; no brep form is produced here.
    ''' </summary>
    Public Shared Function Extrusion(ivRhObj As RhinoObject) As Extrusion
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Rhino.Geometry.Extrusion).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Extrusion(ivGeoObj As GeometryBase) As Extrusion
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.Extrusion).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' No type check is made, so any object's geometry is copied; Nothing comes back only for a
    ''' null object or when an exception is thrown.
    ''' </summary>
    Public Shared Function GeometryBase(ivRhObj As RhinoObject) As GeometryBase
        Try
            If ivRhObj IsNot Nothing Then Return ivRhObj.Geometry.Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Grip(ivRhObj As RhinoObject) As Point3dGrid
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Point3dGrid).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Grip(ivGeoObj As GeometryBase) As Point3dGrid
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.Point3dGrid).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Hatch(ivRhObj As RhinoObject) As Hatch
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Rhino.Geometry.Hatch).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Hatch(ivGeoObj As GeometryBase) As Hatch
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.Hatch).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the document's own definition entry, not a copy, and only for objects flagged as
    ''' definition geometry; every other object gives Nothing.
    ''' </summary>
    Public Shared Function InstanceDefinition(ivRhObj As RhinoObject) As InstanceDefinition
        Try
            If ivRhObj IsNot Nothing Then
                If ivRhObj.IsInstanceDefinitionGeometry = True Then
                    ' The definition table of the object's own document is searched.
                    Dim defin_tb = ivRhObj.Document.InstanceDefinitions
                    ' Linear scan: each definition's member list is read until one contains the
                    ' object's Id, so the first matching definition wins.
                    For Each defin_rh In defin_tb
                        ' A definition matches when the object is one of its member objects.
                        If Array.Exists(defin_rh.GetObjects(), Function(o) o.Id = ivRhObj.Id) Then
                            Return defin_rh
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the instance reference geometry itself; the definition's member objects are not
    ''' copied.
    ''' </summary>
    Public Shared Function InstanceReference(ivRhObj As RhinoObject) As InstanceReferenceGeometry
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Rhino.Geometry.InstanceReferenceGeometry).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function InstanceReference(ivGeoObj As GeometryBase) As InstanceReferenceGeometry
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.InstanceReferenceGeometry).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reuses Annotation, so the result is already a copy; the second TryCast returns Nothing
    ''' quietly for other annotation kinds such as text or dimensions, without an exception.
    ''' </summary>
    Public Shared Function Leader(ivRhObj As RhinoObject) As Leader
        Try
            Dim annotation_rh = Annotation(ivRhObj)
            If annotation_rh IsNot Nothing Then Return TryCast(annotation_rh, Leader)
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Light(ivRhObj As RhinoObject) As Light
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Rhino.Geometry.Light).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Light(ivGeoObj As GeometryBase) As Light
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.Light).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Line is a structure, so Return Nothing gives the default Line value rather than a null
    ''' reference, and every rejected input gets that value.
    ''' </summary>
    Public Shared Function Line(ivRhObj As RhinoObject) As Line
        Try
            ' Confirm object is a curve.
            If ivRhObj IsNot Nothing Then
                ' For non-curve geometry rh_curve is Nothing, so the IsClosed call below throws
                ' and the Catch gives the default result.
                Dim rh_curve As Curve = TryCast(ivRhObj.Geometry, Curve)

                ' Confirm curve is not closed and is a polyline of two points.
                If rh_curve.IsClosed = False Then
                    Dim rh_polyline As Polyline = Nothing
                    If rh_curve.TryGetPolyline(rh_polyline) Then
                        ' Two vertices mean a single straight segment: a line curve from A to B
                        ' gives polyline {A, B} and the Line A to B, while an open three-vertex
                        ' polyline is rejected.
                        If rh_polyline.Count = 2 Then
                            Return New Rhino.Geometry.Line(rh_polyline(0), rh_polyline(1))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' DuplicateMesh copies vertices and faces so the document mesh is left unchanged by edits to
    ''' the result.
    ''' </summary>
    Public Shared Function Mesh(ivRhObj As RhinoObject) As Mesh
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Rhino.Geometry.Mesh).DuplicateMesh
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Mesh(ivGeoObj As GeometryBase) As Mesh
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.Mesh).DuplicateMesh
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function MorphControl(ivRhObj As RhinoObject) As MorphControl
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Rhino.Geometry.MorphControl).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function MorphControl(ivGeoObj As GeometryBase) As MorphControl
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.MorphControl).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a new reference to the live document object rather than copying its geometry, so the
    ''' result stays tied to the document.
    ''' </summary>
    Public Shared Function ObjRef(ivRhObj As RhinoObject) As ObjRef
        Try
            If ivRhObj IsNot Nothing Then
                Return New ObjRef(ivRhObj)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Point3d is a structure, so a null object or non-point geometry returns the default Point3d
    ''' instead of Nothing; Location is read as a value, so the result does not follow later changes
    ''' to the point object.
    ''' </summary>
    Public Shared Function Point3d(ivRhObj As RhinoObject) As Rhino.Geometry.Point3d
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Rhino.Geometry.Point).Location
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Point3d(ivGeoObj As GeometryBase) As Point3d
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.Point).Location
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the cloud through the PointCloud copy constructor instead of Duplicate, giving a new
    ''' cloud with the same points.
    ''' </summary>
    Public Shared Function PointSet(ivRhObj As RhinoObject) As PointCloud
        Try
            If ivRhObj IsNot Nothing Then
                Dim pointcloud_rh = TryCast(ivRhObj.Geometry, PointCloud)
                Return New PointCloud(pointcloud_rh)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function PointSet(ivGeoObj As GeometryBase) As PointCloud
        Try
            If ivGeoObj IsNot Nothing Then
                Dim pointcloud_rh = TryCast(ivGeoObj, Rhino.Geometry.PointCloud)
                Return New PointCloud(pointcloud_rh)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The outer TryCast narrows the GeometryBase returned by Duplicate back to SubD.
    ''' </summary>
    Public Shared Function SubD(ivRhObj As RhinoObject) As SubD
        Try
            ' A wrong kind makes TryCast yield Nothing, so Duplicate throws, giving Nothing.
            If ivRhObj IsNot Nothing Then Return TryCast(TryCast(ivRhObj.Geometry, Rhino.Geometry.SubD).Duplicate, Rhino.Geometry.SubD)
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike most functions here, no copy is made: the caller's own SubD instance is returned, so
    ''' edits to the result change the input; other kinds give Nothing without an exception.
    ''' </summary>
    Public Shared Function SubD(ivGeoObj As GeometryBase) As SubD
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.SubD)
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Duplicate gives a separate surface; a Brep is not a Surface, so brep objects give Nothing
    ''' here and are read through the Brep functions.
    ''' </summary>
    Public Shared Function Surface(ivRhObj As RhinoObject) As Rhino.Geometry.Surface
        Try
            If ivRhObj IsNot Nothing Then Return TryCast(ivRhObj.Geometry, Rhino.Geometry.Surface).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function Surface(ivGeoObj As GeometryBase) As Rhino.Geometry.Surface
        Try
            If ivGeoObj IsNot Nothing Then Return TryCast(ivGeoObj, Rhino.Geometry.Surface).Duplicate
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The outer TryCast narrows Duplicate's GeometryBase result back to TextDot.
    ''' </summary>
    Public Shared Function TextDot(ivRhObj As RhinoObject) As TextDot
        Try
            If ivRhObj IsNot Nothing Then
                Dim textdot_rh = TryCast(ivRhObj.Geometry, Rhino.Geometry.TextDot)
                ' The whole dot is duplicated. Geometry that is not a dot
                ' makes textdot_rh Nothing, and Duplicate then throws.
                Return TryCast(textdot_rh.Duplicate, Rhino.Geometry.TextDot)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same steps as the RhinoObject overload, for a dot not read from a document object.
    ''' </summary>
    Public Shared Function TextDot(ivGeoObj As GeometryBase) As TextDot
        Try
            If ivGeoObj IsNot Nothing Then
                Dim textdot_rh = TryCast(ivGeoObj, Rhino.Geometry.TextDot)
                ' The whole dot is duplicated. Geometry that is not a dot
                ' makes textdot_rh Nothing, and Duplicate then throws.
                Return TryCast(textdot_rh.Duplicate, Rhino.Geometry.TextDot)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

#End Region

End Class
