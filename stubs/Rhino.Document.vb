' Stand-in of RhinoCommon (Rhino can't run here): the document, its tables and objects the project calls,
' written from its callers. The tables are in-memory lists that really hold what is added.
Imports Rhino.Geometry

Namespace Rhino

    Public NotInheritable Class RhinoDoc
        ' Rhino always has a document open; a new document becomes the active one.
        Public Shared Property ActiveDoc As RhinoDoc = New RhinoDoc()

        Public Sub New()
            ActiveDoc = Me
            Objects = New DocObjects.Tables.ObjectTable(Me)
            Layers = New DocObjects.Tables.LayerTable()
            Groups = New DocObjects.Tables.GroupTable()
            DimStyles = New DocObjects.Tables.DimStyleTable()
            Views = New DocObjects.Tables.ViewTable()
            InstanceDefinitions = New DocObjects.Tables.InstanceDefinitionTable()
        End Sub

        Public ReadOnly Property Objects As DocObjects.Tables.ObjectTable
        Public ReadOnly Property Layers As DocObjects.Tables.LayerTable
        Public ReadOnly Property Groups As DocObjects.Tables.GroupTable
        Public ReadOnly Property DimStyles As DocObjects.Tables.DimStyleTable
        Public ReadOnly Property Views As DocObjects.Tables.ViewTable
        Public ReadOnly Property InstanceDefinitions As DocObjects.Tables.InstanceDefinitionTable

        Public Property ModelUnitSystem As UnitSystem = UnitSystem.Millimeters
        Public Property ModelAbsoluteTolerance As Double = 0.001
        Public Property ModelAngleToleranceDegrees As Double = 1.0
    End Class

End Namespace

Namespace Rhino.DocObjects

    Public Enum ObjectColorSource As Integer
        ColorFromLayer = 0
        ColorFromObject = 1
    End Enum

    Public Class ObjectAttributes
        Private _groups As New List(Of Integer)

        Public Property Name As String
        Public Property ColorSource As ObjectColorSource = ObjectColorSource.ColorFromLayer
        Public Property ObjectColor As Color = Color.Black
        Public Property LayerIndex As Integer

        Public Function Duplicate() As ObjectAttributes
            Dim copy = DirectCast(MemberwiseClone(), ObjectAttributes)
            copy._groups = New List(Of Integer)(_groups)
            Return copy
        End Function

        Public Function GetGroupList() As Integer()
            Return _groups.ToArray()
        End Function

        Public Sub RemoveFromAllGroups()
            _groups.Clear()
        End Sub

        Public Sub AddToGroup(groupIndex As Integer)
            If groupIndex >= 0 AndAlso Not _groups.Contains(groupIndex) Then _groups.Add(groupIndex)
        End Sub
    End Class

    Public Class RhinoObject
        Private Shared _lastSerialNumber As UInteger
        Private _selected As Boolean

        Friend Sub New(geometry As GeometryBase, attributes As ObjectAttributes, document As RhinoDoc)
            Me.Document = document
            Me.Geometry = geometry
            Me.Attributes = attributes
            Id = Guid.NewGuid()
            _lastSerialNumber += 1UI
            RuntimeSerialNumber = _lastSerialNumber
        End Sub

        Public ReadOnly Property Id As Guid
        Public ReadOnly Property Document As RhinoDoc
        Public ReadOnly Property Geometry As GeometryBase
        Public ReadOnly Property Attributes As ObjectAttributes
        Public ReadOnly Property RuntimeSerialNumber As UInteger

        Public ReadOnly Property ObjectType As ObjectType
            Get
                Return Geometry.ObjectType
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Attributes.Name
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Geometry IsNot Nothing AndAlso Geometry.IsValid
            End Get
        End Property

        Public ReadOnly Property IsInstanceDefinitionGeometry As Boolean
            Get
                ' This stub always answers False, while in RhinoCommon the property is True for
                ' objects that belong to a block (instance) definition.
                Return False
            End Get
        End Property

        Friend ReadOnly Property IsSelected As Boolean
            Get
                Return _selected
            End Get
        End Property

        ' Returns 1 when the object is selected afterwards, 0 when it is not.
        Public Function [Select]([on] As Boolean) As Integer
            _selected = [on]
            Return If([on], 1, 0)
        End Function

        Public Function DuplicateGeometry() As GeometryBase
            Return Geometry.Duplicate()
        End Function
    End Class

    Public NotInheritable Class ObjRef
        Private ReadOnly _object As RhinoObject

        Public Sub New(rhinoObject As RhinoObject)
            _object = rhinoObject
        End Sub

        Public Function [Object]() As RhinoObject
            Return _object
        End Function
    End Class

    Public Class ObjectEnumeratorSettings
        Public Property ObjectTypeFilter As ObjectType = ObjectType.AnyObject
        Public Property SelectedObjectsFilter As Boolean
        Public Property IncludeLights As Boolean
        Public Property IncludeGrips As Boolean
        Public Property NormalObjects As Boolean = True
        Public Property LockedObjects As Boolean = True
        Public Property HiddenObjects As Boolean
        Public Property ReferenceObjects As Boolean = True
    End Class

    Public Class Layer
        Friend _table As Tables.LayerTable
        Friend _index As Integer = -1
        Friend _id As Guid

        Public Property Name As String
        Public Property Color As Color = Color.Black
        Public Property ParentLayerId As Guid
        Public Property IsLocked As Boolean
        Public Property IsVisible As Boolean = True

        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property

        Public ReadOnly Property Id As Guid
            Get
                Return _id
            End Get
        End Property

        ' "Parent::Child"; a layer outside a document has just its name.
        Public ReadOnly Property FullPath As String
            Get
                Dim parent = If(_table Is Nothing, Nothing, _table.FindId(ParentLayerId))
                Return If(parent Is Nothing, Name, parent.FullPath & "::" & Name)
            End Get
        End Property

        Friend Function Duplicate() As Layer
            Return DirectCast(MemberwiseClone(), Layer)
        End Function

        ' A name is not blank, has no "::" separator, no control characters and no surrounding spaces.
        Public Shared Function IsValidName(name As String) As Boolean
            If String.IsNullOrWhiteSpace(name) Then Return False
            If name.Contains("::") OrElse name.Trim() <> name Then Return False
            Return Not name.Any(Function(c) Char.IsControl(c))
        End Function
    End Class

    Public NotInheritable Class Group
        Friend Sub New(name As String, index As Integer)
            Me.Name = name
            Me.Index = index
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Index As Integer
    End Class

    Public NotInheritable Class Font
        Friend Sub New(familyName As String)
            EnglishFamilyName = familyName
        End Sub

        Public ReadOnly Property EnglishFamilyName As String

        ' The font families installed on this machine.
        Public Shared Function InstalledFonts() As Font()
            Try
                Using fonts As New Drawing.Text.InstalledFontCollection()
                    Return fonts.Families.Select(Function(f) New Font(f.Name)).ToArray()
                End Using
            Catch ex As Exception
                Return New Font() {}
            End Try
        End Function
    End Class

    Public Class DimensionStyle
        Friend _index As Integer = -1

        Public Property Name As String
        Public Property Font As Font
        Public Property TextHeight As Double = 1.0
        Public Property DimensionScale As Double = 1.0

        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property

        Friend Function Duplicate() As DimensionStyle
            Return DirectCast(MemberwiseClone(), DimensionStyle)
        End Function
    End Class

    Public NotInheritable Class InstanceDefinition
        Public ReadOnly Property Id As Guid

        ' No definition gets member objects here.
        Public Function GetObjects() As RhinoObject()
            Return New RhinoObject() {}
        End Function
    End Class

End Namespace

Namespace Rhino.DocObjects.Tables

    Public NotInheritable Class ObjectTable
        Private ReadOnly _doc As RhinoDoc
        Private ReadOnly _objects As New List(Of RhinoObject)

        Friend Sub New(doc As RhinoDoc)
            _doc = doc
        End Sub

        ' Stores a copy of the geometry and of the attributes; without attributes the object goes on the current layer.
        Public Function Add(geometry As GeometryBase, Optional attributes As ObjectAttributes = Nothing) As Guid
            If geometry Is Nothing Then Return Guid.Empty
            Dim atts = If(attributes Is Nothing, New ObjectAttributes With {.LayerIndex = _doc.Layers.CurrentLayerIndex}, attributes.Duplicate())
            Dim obj As New RhinoObject(If(geometry.Duplicate(), geometry), atts, _doc)
            _objects.Add(obj)
            Return obj.Id
        End Function

        Public Function AddCurve(curve As Curve, Optional attributes As ObjectAttributes = Nothing) As Guid
            Return Add(curve, attributes)
        End Function

        Public Function AddLine(line As Line, Optional attributes As ObjectAttributes = Nothing) As Guid
            Return Add(New LineCurve(line), attributes)
        End Function

        Public Function AddBrep(brep As Brep, Optional attributes As ObjectAttributes = Nothing) As Guid
            Return Add(brep, attributes)
        End Function

        Public Function AddTextDot(dot As TextDot, Optional attributes As ObjectAttributes = Nothing) As Guid
            Return Add(dot, attributes)
        End Function

        Public Function Find(objectId As Guid) As RhinoObject
            Return _objects.FirstOrDefault(Function(o) o.Id = objectId)
        End Function

        Public Function FindId(id As Guid) As RhinoObject
            Return Find(id)
        End Function

        Public Function Delete(objectId As Guid, quiet As Boolean) As Boolean
            Return _objects.RemoveAll(Function(o) o.Id = objectId) > 0
        End Function

        Public Function UnselectAll() As Integer
            Dim selected = _objects.Where(Function(o) o.IsSelected).ToList()
            For Each o In selected
                o.Select(False)
            Next
            Return selected.Count
        End Function

        Public Function FindByObjectType(filter As ObjectType) As RhinoObject()
            Return _objects.Where(Function(o) (o.ObjectType And filter) <> 0).ToArray()
        End Function

        Public Function AllObjectsSince(runtimeSerialNumber As UInteger) As RhinoObject()
            Return _objects.Where(Function(o) o.RuntimeSerialNumber > runtimeSerialNumber).ToArray()
        End Function

        Public Function GetObjectList(settings As ObjectEnumeratorSettings) As IEnumerable(Of RhinoObject)
            ' Only the type filter and the selected-objects filter are applied here.
            ' IncludeLights, IncludeGrips, NormalObjects, LockedObjects, HiddenObjects and
            ' ReferenceObjects are ignored, unlike in RhinoCommon, where these settings decide
            ' which locked, hidden, reference, light and grip objects are listed.
            Return _objects.Where(Function(o) (o.ObjectType And settings.ObjectTypeFilter) <> 0 AndAlso
                                      (Not settings.SelectedObjectsFilter OrElse o.IsSelected)).ToList()
        End Function

        Public Function GetObjectList(typeFilter As ObjectType) As IEnumerable(Of RhinoObject)
            Return GetObjectList(New ObjectEnumeratorSettings With {.ObjectTypeFilter = typeFilter})
        End Function
    End Class

    Public NotInheritable Class LayerTable
        Private ReadOnly _layers As New List(Of Layer)

        Friend Sub New()
            Add(New Layer With {.Name = "Default"})
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Layer
            Get
                Return _layers(index)
            End Get
        End Property

        ''' <summary>
        ''' The current layer is fixed at index 0 ("Default") in this stub, whereas RhinoCommon lets
        ''' the current layer be changed, for example with SetCurrentLayerIndex.
        ''' </summary>
        Public ReadOnly Property CurrentLayerIndex As Integer = 0

        Public ReadOnly Property CurrentLayer As Layer
            Get
                Return _layers(CurrentLayerIndex)
            End Get
        End Property

        Public Function FindId(layerId As Guid) As Layer
            If layerId = Guid.Empty Then Return Nothing
            Return _layers.FirstOrDefault(Function(l) l.Id = layerId)
        End Function

        Public Function FindIndex(index As Integer) As Layer
            Return If(index >= 0 AndAlso index < _layers.Count, _layers(index), Nothing)
        End Function

        ' Full paths are compared ignoring case, as layer names are.
        Public Function FindByFullPath(layerPath As String, notFoundReturnValue As Integer) As Integer
            Dim found = _layers.FirstOrDefault(Function(l) String.Equals(l.FullPath, layerPath, StringComparison.OrdinalIgnoreCase))
            Return If(found Is Nothing, notFoundReturnValue, found.Index)
        End Function

        ' Adds a copy of the layer; -1 for an invalid name, an unknown parent or a full path already in use.
        Public Function Add(layer As Layer) As Integer
            If layer Is Nothing OrElse Not Layer.IsValidName(layer.Name) Then Return -1
            If layer.ParentLayerId <> Guid.Empty AndAlso FindId(layer.ParentLayerId) Is Nothing Then Return -1
            Dim copy = layer.Duplicate()
            copy._table = Me
            If FindByFullPath(copy.FullPath, -1) >= 0 Then Return -1
            copy._index = _layers.Count
            copy._id = If(layer.Id = Guid.Empty OrElse FindId(layer.Id) IsNot Nothing, Guid.NewGuid(), layer.Id)
            _layers.Add(copy)
            Return copy._index
        End Function
    End Class

    Public NotInheritable Class GroupTable
        Private ReadOnly _groups As New List(Of Group)

        Friend Sub New()
        End Sub

        ' -1 when the name is already in use (ignoring case).
        Public Function Add(groupName As String) As Integer
            If FindName(groupName) IsNot Nothing Then Return -1
            _groups.Add(New Group(groupName, _groups.Count))
            Return _groups.Count - 1
        End Function

        Public Function FindName(groupName As String) As Group
            Return _groups.FirstOrDefault(Function(g) String.Equals(g.Name, groupName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GroupName(groupIndex As Integer) As String
            Return If(groupIndex >= 0 AndAlso groupIndex < _groups.Count, _groups(groupIndex).Name, Nothing)
        End Function

        Public Function GroupNames(ignoreDeletedGroups As Boolean) As String()
            ' The ignoreDeletedGroups argument is ignored, and the names come back in index order.
            Return _groups.Select(Function(g) g.Name).ToArray()
        End Function
    End Class

    Public NotInheritable Class DimStyleTable
        Private ReadOnly _styles As New List(Of DimensionStyle)

        Friend Sub New()
            Add(New DimensionStyle With {.Name = "Default"}, False)
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As DimensionStyle
            Get
                Return _styles(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _styles.Count
            End Get
        End Property

        Public ReadOnly Property Current As DimensionStyle
            Get
                ' This stub always returns the first style ("Default"), while in RhinoCommon the
                ' current dimension style can be changed to another entry of the table.
                Return _styles(0)
            End Get
        End Property

        Public Function FindName(name As String) As DimensionStyle
            Return _styles.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ' Adds a copy of the style; -1 for a blank name or a name already in use.
        Public Function Add(dimstyle As DimensionStyle, reference As Boolean) As Integer
            If dimstyle Is Nothing OrElse String.IsNullOrWhiteSpace(dimstyle.Name) OrElse FindName(dimstyle.Name) IsNot Nothing Then Return -1
            Dim copy = dimstyle.Duplicate()
            copy._index = _styles.Count
            _styles.Add(copy)
            Return copy._index
        End Function
    End Class

    Public NotInheritable Class InstanceDefinitionTable
        Implements IEnumerable(Of InstanceDefinition)

        Private ReadOnly _definitions As New List(Of InstanceDefinition)

        Friend Sub New()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of InstanceDefinition) Implements IEnumerable(Of InstanceDefinition).GetEnumerator
            Return _definitions.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public NotInheritable Class ViewTable
        Friend Sub New()
        End Sub

        Public ReadOnly Property ActiveView As New Display.RhinoView()
        Public Property RedrawEnabled As Boolean = True

        ''' <summary>
        ''' The body is empty, so nothing is redrawn here; in RhinoCommon this call redraws the
        ''' document's views.
        ''' </summary>
        Public Sub Redraw()
        End Sub
    End Class

End Namespace
