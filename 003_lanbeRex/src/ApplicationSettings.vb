' A static helper library for the active Rhino document. It matches localized string pairs, finds
' the nearest point, and resolves or creates layers from a colon-separated path, walking parent
' layers for visibility and lock state. It also makes unique group names, gets or creates text
' dimension styles, zooms to the selection, finds objects by name and copies objects into fresh
' groups. Small classes hold old-to-new group name pairs, snapshot and restore osnap and cursor
' tooltip settings, and keep a list of command items that can be compared and round-tripped
' through numbered XML elements.
Imports torleRex

''' <summary>Rhino object library</summary>
Public NotInheritable Class lib_Rhino
    ''' <summary>
    ''' Each pair is checked English first, then Local, case-insensitively through ToUpper, and the
    ''' first matching index wins. For example, searching "line" in pairs
    ''' ("Circle","Cerchio"),("Line","Linea") returns 1. No match returns -1, and so does any
    ''' exception (for example a Nothing array or search text), because the empty Catch leaves resp
    ''' at -1.
    ''' </summary>
    Public Shared Function IndexOfLocalizeString(ByVal ivValues() As Rhino.UI.LocalizeStringPair, ByVal ivTextToSearch As String) As Integer
        Dim resp As Integer = -1
        Try
            ' -----------------------------------------------------------------------------
            ' ricerca
            ' -----------------------------------------------------------------------------
            For i As Integer = 0 To ivValues.Length - 1
                If ivValues(i).English.ToUpper = ivTextToSearch.ToUpper Then
                    resp = i
                    Exit For
                ElseIf ivValues(i).Local.ToUpper = ivTextToSearch.ToUpper Then
                    resp = i
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
        Return resp
    End Function 'IndexOfLocalizeString
    ''' <summary>
    ''' Copies the combo items into a LocalizeStringPair array so the array overload can do the
    ''' matching. An empty or Nothing collection returns -1 at once.
    ''' </summary>
    Public Shared Function IndexOfLocalizeString(ByVal ivItems As ComboBox.ObjectCollection, ByVal ivValue As String) As Integer
        Dim resp As Integer = -1
        Try
            ' -----------------------------------------------------------------------------
            ' se la lista non è valida, esco
            ' -----------------------------------------------------------------------------
            If ivItems Is Nothing OrElse ivItems.Count = 0 Then Return resp
            ' CType throws if any item is not a LocalizeStringPair; the Catch then returns -1
            ' rather than a partial result.
            Dim newValues(ivItems.Count - 1) As Rhino.UI.LocalizeStringPair
            For i As Integer = 0 To ivItems.Count - 1
                newValues(i) = CType(ivItems.Item(i), Rhino.UI.LocalizeStringPair)
            Next
            ' ------------------------------------------------------------------------------------
            ' ricavo l'indice
            ' ------------------------------------------------------------------------------------
            resp = IndexOfLocalizeString(newValues, ivValue)
        Catch ex As Exception
            Return resp
        End Try
        Return resp
    End Function
    ''' <summary>
    ''' Same as the collection overload, but takes the combo box itself, so a Nothing control is
    ''' rejected before its Items are read.
    ''' </summary>
    Public Shared Function IndexOfLocalizeString(ByVal ivComboBox As ComboBox, ByVal ivValue As String) As Integer
        Dim resp As Integer = -1
        Try
            ' -----------------------------------------------------------------------------
            ' se la lista non è valida, esco
            ' -----------------------------------------------------------------------------
            If ivComboBox Is Nothing OrElse ivComboBox.Items.Count = 0 Then Return resp
            Dim newValues(ivComboBox.Items.Count - 1) As Rhino.UI.LocalizeStringPair
            For i As Integer = 0 To ivComboBox.Items.Count - 1
                newValues(i) = CType(ivComboBox.Items.Item(i), Rhino.UI.LocalizeStringPair)
            Next
            ' ------------------------------------------------------------------------------------
            ' ricavo l'indice
            ' ------------------------------------------------------------------------------------
            resp = IndexOfLocalizeString(newValues, ivValue)
        Catch ex As Exception
            Return resp
        End Try
        Return resp
    End Function
    ''' <summary>
    ''' Returns the PointA of the intersection event nearest to ivFrom, or Point3d.Unset when there
    ''' are no events or an exception occurs.
    ''' </summary>
    Public Shared Function Point_GetClosest(ByVal ivFrom As Rhino.Geometry.Point3d, ByVal ivPoints As Rhino.Geometry.Intersect.CurveIntersections) As Rhino.Geometry.Point3d
        Try
            '------------------------------------------------------------------------------
            'Distance min
            '------------------------------------------------------------------------------
            Dim oldDist As Double = Double.MaxValue
            Dim newDist As Double
            Dim cPinx As Integer = -1
            For i As Integer = 0 To ivPoints.Count - 1
                newDist = ivFrom.DistanceTo(ivPoints(i).PointA)
                ' The strict less-than keeps the first of equally distant points. For example,
                ' from (0,0,0), candidates (3,4,0) at distance 5 and (1,0,0) at distance 1 leave
                ' cPinx = 1.
                If newDist < oldDist Then oldDist = newDist : cPinx = i
            Next
            '------------------------------------------------------------------------------
            'Assegno il punto più vicino
            '------------------------------------------------------------------------------
            If cPinx > -1 Then
                Return New Rhino.Geometry.Point3d(ivPoints(cPinx).PointA)
            End If
        Catch ex As Exception
        End Try
        Return Rhino.Geometry.Point3d.Unset
    End Function 'Point_GetClosest
    ''' <summary>
    ''' Same nearest-point search over a plain point list; an empty list or an exception gives
    ''' Point3d.Unset.
    ''' </summary>
    Public Shared Function Point_GetClosest(ByVal ivFrom As Rhino.Geometry.Point3d, ByVal ivPoints As List(Of Rhino.Geometry.Point3d)) As Rhino.Geometry.Point3d
        Try
            '------------------------------------------------------------------------------
            'Distance min
            '------------------------------------------------------------------------------
            Dim oldDist As Double = Double.MaxValue
            Dim newDist As Double
            Dim cPinx As Integer = -1
            For i As Integer = 0 To ivPoints.Count - 1
                newDist = ivFrom.DistanceTo(ivPoints.Item(i))
                If newDist < oldDist Then oldDist = newDist : cPinx = i
            Next
            '------------------------------------------------------------------------------
            'Assegno il punto più vicino
            '------------------------------------------------------------------------------
            If cPinx > -1 Then
                Return New Rhino.Geometry.Point3d(ivPoints.Item(cPinx))
            End If
        Catch ex As Exception
        End Try
        Return Rhino.Geometry.Point3d.Unset
    End Function 'Point_GetClosest
    ''' <summary>
    ''' Returns the index of the layer at the given path and creates every missing level along the
    ''' way. Each new level is parented to the level before it and gets the default layer color.
    ''' Blank input or any exception returns -1.
    ''' </summary>
    Public Shared Function Layer_GetIndex(ByVal ivLayerPath As String) As Integer
        Try
            '-----------------------------------------------------------------------------------
            'Check path
            '-----------------------------------------------------------------------------------
            If String.IsNullOrWhiteSpace(ivLayerPath) Then Return -1
            ivLayerPath = ivLayerPath.Trim
            '-----------------------------------------------------------------------------------
            'Layer riferimento e stringaPath
            '-----------------------------------------------------------------------------------
            Dim cLayer As Rhino.DocObjects.Layer
            ' The input is split on single colons, one segment per level. Rhino's own "::"
            ' separator is rebuilt below from these segments.
            Dim aNames() As String = ivLayerPath.Split(CType(":", Char()))
            Dim cLayerRef As Rhino.DocObjects.Layer = Nothing, cPathTmp As String, cInx As Integer = -1
            '-----------------------------------------------------------------------------------
            '#N Controllo ogni layer
            '-----------------------------------------------------------------------------------
            If aNames Is Nothing OrElse aNames.Length = 0 Then Return -1
            ' For each depth i, the path is rebuilt from segments 0..i. For example, "Walls:Doors"
            ' is looked up first as "Walls", then as "Walls::Doors", so a parent always exists
            ' before its child is searched or created.
            For i As Integer = 0 To aNames.Length - 1
                'Setto il path
                cPathTmp = Nothing
                For k As Integer = 0 To i
                    If Rhino.DocObjects.Layer.IsValidName(aNames(k)) Then
                        cPathTmp &= aNames(k) & "::"
                    End If
                Next 'k
                ' Strips the trailing "::" added after the last kept segment. If no segment passed
                ' IsValidName, cPathTmp is Nothing, this call throws, and the Catch returns -1.
                cPathTmp = cPathTmp.Substring(0, cPathTmp.Length - 2)
                'Prendo l'indice del layer
                cInx = Rhino.RhinoDoc.ActiveDoc.Layers.FindByFullPath(cPathTmp, -1)
                ' A missing level is created as a child of cLayerRef, which holds the layer
                ' resolved at the previous depth; at depth 0 it has no parent.
                If cInx < 0 Then
                    cLayer = New Rhino.DocObjects.Layer
                    If cLayerRef IsNot Nothing Then cLayer.ParentLayerId = cLayerRef.Id
                    cLayer.Name = aNames(i)
                    cLayer.Color = Rhino.ApplicationSettings.AppearanceSettings.DefaultLayerColor
                    cInx = Rhino.RhinoDoc.ActiveDoc.Layers.Add(cLayer)
                    ' cLayerRef is re-read from the table by index, so the next depth takes its
                    ' parent Id from the layer stored in the document.
                    cLayerRef = Rhino.RhinoDoc.ActiveDoc.Layers.FindIndex(cInx)
                Else
                    cLayerRef = Rhino.RhinoDoc.ActiveDoc.Layers.FindIndex(cInx)
                End If
            Next 'i
            '-----------------------------------------------------------------------------------
            'Reso
            '-----------------------------------------------------------------------------------
            Return cInx
        Catch ex As Exception
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' True only when the layer and every ancestor up to the root are visible. An invalid index or
    ''' any exception gives False.
    ''' </summary>
    Public Shared Function Layer_IsVisible(ByVal ivLayerIndex As Integer) As Boolean
        Try 'non gestisco gli errore di programmazione
            '-----------------------------------------------------------------------------------
            'Istanza layer e neste fino a root
            '-----------------------------------------------------------------------------------
            Dim cLayer As Rhino.DocObjects.Layer = Rhino.RhinoDoc.ActiveDoc.Layers.Item(ivLayerIndex)
            If cLayer.IsVisible = False Then Return False
            ' Climbs one parent per pass through ParentLayerId and FindId, and stops at the first
            ' hidden layer or when no parent is found.
            Do
                Dim cParentId As Guid = cLayer.ParentLayerId
                Dim cLayerParent = Rhino.RhinoDoc.ActiveDoc.Layers.FindId(cLayer.ParentLayerId)
                ' A top-level layer's parent Id matches no layer, so FindId returns Nothing;
                ' reaching that point means no layer on the chain was hidden.
                If cLayerParent Is Nothing Then Return True 'Se il layer non ha padre potrebbe succedere
                cLayer = Rhino.RhinoDoc.ActiveDoc.Layers.Item(cLayerParent.Index)
                If cLayer.IsVisible = False Then Return False
            Loop
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Makes the layer and each of its ancestors visible, walking up the same parent chain as
    ''' Layer_IsVisible until FindId finds no parent. Exceptions are swallowed.
    ''' </summary>
    Public Shared Sub Layer_ForceVisibility(ByVal ivLayerIndex As Integer)
        Try 'non gestisco gli errore di programmazione
            '-----------------------------------------------------------------------------------
            'Instanzio layer e risalgo fino a root
            '-----------------------------------------------------------------------------------
            Dim cLayer As Rhino.DocObjects.Layer = Rhino.RhinoDoc.ActiveDoc.Layers.Item(ivLayerIndex)
            If cLayer.IsVisible = False Then cLayer.IsVisible = True
            Do
                Dim cParentId As Guid = cLayer.ParentLayerId
                Dim cLayerParent = Rhino.RhinoDoc.ActiveDoc.Layers.FindId(cLayer.ParentLayerId)
                If cLayerParent Is Nothing Then Exit Sub 'se il layer non ha padre potrebbe succedere
                cLayer = Rhino.RhinoDoc.ActiveDoc.Layers.Item(cLayerParent.Index)
                If cLayer.IsVisible = False Then cLayer.IsVisible = True
            Loop
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' True when the layer or any ancestor is locked. It returns at the first locked layer found
    ''' while climbing, and returns False at the root or on an exception.
    ''' </summary>
    Public Shared Function Layer_IsLocked(ByVal ivLayerIndex As Integer) As Boolean
        Try 'non gestisco gli errore di programmazione
            '-----------------------------------------------------------------------------------
            'Istanza layer e neste fino a root
            '-----------------------------------------------------------------------------------
            Dim cLayer As Rhino.DocObjects.Layer = Rhino.RhinoDoc.ActiveDoc.Layers.Item(ivLayerIndex)
            If cLayer.IsLocked = True Then Return True
            Do
                Dim cParentId As Guid = cLayer.ParentLayerId
                Dim cLayerParent = Rhino.RhinoDoc.ActiveDoc.Layers.FindId(cLayer.ParentLayerId)
                If cLayerParent Is Nothing Then Return False 'se il layer non ha padre potrebbe succedere
                cLayer = Rhino.RhinoDoc.ActiveDoc.Layers.Item(cLayerParent.Index)
                If cLayer.IsLocked = True Then Return True
            Loop
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Builds a group name not yet in the document by adding an increasing counter to ivName,
    ''' starting at 1, so the bare name itself is never returned. The comparison ignores case.
    ''' Returns Nothing on an exception.
    ''' </summary>
    Public Shared Function Group_GetName(ByVal ivName As String) As String
        Dim resp As String = Nothing
        Try
            '-----------------------------------------------------------------------------------
            'Memorizzo gruppi in uso
            '-----------------------------------------------------------------------------------
            Dim aGroups() As String = Rhino.RhinoDoc.ActiveDoc.Groups.GroupNames(True)
            Dim n As Integer = 0
            Dim iName As String = Nothing
' The label restarts the scan with the next counter whenever a candidate matches an existing name.
' For example, "Door" with groups "Door1" and "DOOR2" tries Door1, then Door2, and returns
' "Door3".
ricerca:
            n += 1
            iName = ivName & n.ToString
            If aGroups IsNot Nothing Then
                For i As Integer = 0 To aGroups.Length - 1
                    If aGroups(i).ToUpper = iName.ToUpper Then
                        GoTo ricerca
                    End If
                Next
            End If
            Return iName
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the dimension style named ivName, creating one when it does not exist. A new style
    ''' is made only if an installed font has that English family name, and the style uses that
    ''' font; otherwise the result is Nothing.
    ''' </summary>
    Public Shared Function [Font](ByVal ivName As String) As Rhino.DocObjects.DimensionStyle
        Try
            '-------------------------------------------------------------------------
            'Check se esiste lo stile Text
            '-------------------------------------------------------------------------
            Dim cDimStyle As Rhino.DocObjects.DimensionStyle = Rhino.RhinoDoc.ActiveDoc.DimStyles.FindName(ivName)
            ' An existing style wins even if its font differs from ivName, so later calls never
            ' create a second style with the same name.
            If cDimStyle IsNot Nothing Then Return cDimStyle
            '-------------------------------------------------------------------------
            'Ricerca font installato
            '-------------------------------------------------------------------------
            Dim aFonts() As Rhino.DocObjects.Font = Rhino.DocObjects.Font.InstalledFonts
            Dim cFontInx As Integer = -1
            If aFonts IsNot Nothing Then
                For i As Integer = 0 To aFonts.Count - 1
                    ' Matching ignores case and the first installed font with an equal English
                    ' family name is used.
                    If aFonts(i).EnglishFamilyName.ToLower = ivName.ToLower Then cFontInx = i : Exit For
                Next
            End If
            If cFontInx = -1 Then Return Nothing
            '-------------------------------------------------------------------------
            'Crando uno e memorizzo
            '-------------------------------------------------------------------------
            Dim cNewDimStyle As New Rhino.DocObjects.DimensionStyle
            cNewDimStyle.Name = ivName
            cNewDimStyle.Font = aFonts(cFontInx)
            ' The style is read back by name after Add, so the caller gets the instance held in
            ' the document's table rather than the local object.
            Rhino.RhinoDoc.ActiveDoc.DimStyles.Add(cNewDimStyle, False)
            cDimStyle = Rhino.RhinoDoc.ActiveDoc.DimStyles.FindName(ivName)
            Return cDimStyle
        Catch ex As Exception
            Return Nothing
        End Try
    End Function 'FontdStyle
    ''' <summary>
    ''' Returns the table index of the dimension style whose name equals ivName, ignoring case. With
    ''' no match it falls back to the current style's index, so a result of -1 comes only from an
    ''' exception, such as a Nothing name.
    ''' </summary>
    Public Shared Function DimStyles_Index(ByVal ivName As String) As Integer
        Try
            Dim cDimStyleTable As Rhino.DocObjects.Tables.DimStyleTable = Rhino.RhinoDoc.ActiveDoc.DimStyles
            If cDimStyleTable IsNot Nothing Then
                For i As Integer = 0 To cDimStyleTable.Count - 1
                    If cDimStyleTable.Item(i).Name.ToLower = ivName.ToLower Then Return i
                Next
            End If
            ' Reached only when no name matched.
            Return cDimStyleTable.Current.Index
        Catch ex As Exception
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' Zooms the active viewport to the combined bounding box of the selected objects, padded by 5%
    ''' of its size on each axis. With nothing selected the view is left unchanged.
    ''' </summary>
    Public Shared Sub ZoomSelectedObjects()
        Try
            ' These settings widen the enumeration to locked, hidden, reference and grip objects,
            ' while SelectedObjectsFilter limits it to the current selection and lights are left
            ' out.
            Dim ivEnumSet As New Rhino.DocObjects.ObjectEnumeratorSettings
            ivEnumSet.IncludeLights = False
            ivEnumSet.IncludeGrips = True
            ivEnumSet.NormalObjects = True
            ivEnumSet.LockedObjects = True
            ivEnumSet.HiddenObjects = True
            ivEnumSet.ReferenceObjects = True
            ivEnumSet.SelectedObjectsFilter = True
            '------------------------------------------------------------------------------
            'Reperisco gli oggetti e setto il boundary Global
            '------------------------------------------------------------------------------
            Dim cObjs As IEnumerable(Of Rhino.DocObjects.RhinoObject) = Rhino.RhinoDoc.ActiveDoc.Objects.GetObjectList(ivEnumSet)
            Dim cInx As Integer = 0
            Dim cGBox As New Rhino.Geometry.BoundingBox
            For Each obj As Rhino.DocObjects.RhinoObject In cObjs
                Dim cBBox = obj.Geometry.GetBoundingBox(True)
                ' The first object's box seeds cGBox, so the union starts from real geometry
                ' rather than from the default-constructed box. cInx counts the objects so an
                ' empty selection can be detected afterwards.
                If cInx = 0 Then
                    cGBox = New Rhino.Geometry.BoundingBox(cBBox.Min, cBBox.Max)
                Else
                    cGBox.Union(cBBox)
                End If
                cInx += 1
            Next 'obj
            If cInx = 0 Then Exit Sub
            ' The padding is 5% of the extent on each axis. For example, a box 200 wide in X and
            ' 40 deep in Y gets ix = 10 and iy = 2, and a flat box gets iz = 0.
            Dim ix As Double = (cGBox.Max.X - cGBox.Min.X) * 0.05
            Dim iy As Double = (cGBox.Max.Y - cGBox.Min.Y) * 0.05
            Dim iz As Double = (cGBox.Max.Z - cGBox.Min.Z) * 0.05
            cGBox.Inflate(ix, iy, iz)
            Rhino.RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ZoomBoundingBox(cGBox)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns every document object whose name equals ivSearchName, ignoring case unless
    ''' optCaseSensitive is True. Unnamed objects are skipped. No match gives an empty array; an
    ''' exception, such as a Nothing search name, gives Nothing.
    ''' </summary>
    Public Shared Function FindByName(ByVal ivSearchName As String, Optional ByVal optCaseSensitive As Boolean = False) As Rhino.DocObjects.RhinoObject()
        Try
            Dim resp As New List(Of Rhino.DocObjects.RhinoObject)
            Dim cObjs = Rhino.RhinoDoc.ActiveDoc.Objects.GetObjectList(Rhino.DocObjects.ObjectType.AnyObject)
            ' Both sides are upper-cased only in case-insensitive mode, so the plain equality
            ' below covers both modes.
            If optCaseSensitive = False Then ivSearchName = ivSearchName.ToUpper
            For Each Obj In cObjs
                If Obj.Name Is Nothing Then Continue For
                Dim cName As String = Obj.Name
                If optCaseSensitive = False Then cName = cName.ToUpper
                If cName = ivSearchName Then resp.Add(Obj)
            Next
            Return resp.ToArray
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <returns>Restituisce True se tutto OK</returns>
    Public Shared Function CopyObjects(ByVal ivObjToCopy As Rhino.DocObjects.RhinoObject, ByRef iovNewObjId As Guid) As Boolean
        ' Copies one object through the list overload. The new Id is placed in iovNewObjId, which
        ' stays unchanged only if no Id came back at all. The result is True when the copy was
        ' added. If the copy failed, the list holds Guid.Empty, so iovNewObjId becomes Guid.Empty
        ' and the result is False.
        Try
            '-------------------------------------------------------------------------
            'Recupero parametri
            '-------------------------------------------------------------------------
            Dim objsToCopy As New List(Of Rhino.DocObjects.RhinoObject) From {ivObjToCopy}
            Dim cNewObjs As New List(Of Guid)
            Dim cCopyStep As Integer = CopyObjects(objsToCopy, cNewObjs)
            ' Only the first entry matters because exactly one object was passed in.
            If cNewObjs IsNot Nothing AndAlso cNewObjs.Count > 0 Then iovNewObjId = Guid.Parse(cNewObjs.Item(0).ToString)
            '-------------------------------------------------------------------------
            'Risultato
            '-------------------------------------------------------------------------
            Return cCopyStep > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <returns>Restituisce il numero di item inseriti</returns>
    Public Shared Function CopyObjects(ByVal ivObjsToCopy As List(Of Rhino.DocObjects.RhinoObject), ByRef iovNewObjsIds As List(Of Guid)) As Integer
        ' Adds a copy of each object to the document with duplicated attributes. The copy is
        ' placed in newly created groups instead of the source groups. iovNewObjsIds gets one
        ' entry per input in the same order, with Guid.Empty marking a failed copy, and the return
        ' value counts only successful copies. An exception stops the loop and returns the count
        ' reached so far.
        Dim cNobjAdded As Integer
        Try
            '-------------------------------------------------------------------------
            'Reset parametri
            '-------------------------------------------------------------------------
            iovNewObjsIds = New List(Of Guid)
            Dim cNewObjs As New List(Of Rhino.DocObjects.RhinoObject)
            ' cGroupList lives for the whole call and maps each source group name to its one new
            ' name. Objects that shared a group in the source therefore share one new group among
            ' the copies.
            Dim cGroupList As New obj_GroupReplaceList
            cNobjAdded = 0
            '--------------------------------------------------------------------------
            'Ciclo gli elementi e attribuiamo nuovi gruppi non esistenti 
            '--------------------------------------------------------------------------
            For i As Integer = 0 To ivObjsToCopy.Count - 1
                Dim cObjtmp = ivObjsToCopy.Item(i)
                Dim ObjAttr = cObjtmp.Attributes.Duplicate
                '-------------------------------------------------------------------------
                'Verifico/Aggiungo gruppo all'interno dell'attributo
                '-------------------------------------------------------------------------
                Dim objGroupinx() As Integer = ObjAttr.GetGroupList
                ' Holds only this object's group mappings, so its attributes get exactly the new
                ' groups that match the groups it had before.
                Dim objGroupLocalList As obj_GroupReplaceList = New obj_GroupReplaceList
                If objGroupinx IsNot Nothing AndAlso objGroupinx.Length > 0 Then
                    For k As Integer = 0 To objGroupinx.Length - 1
                        Dim GroupName As String = Rhino.RhinoDoc.ActiveDoc.Groups.GroupName(objGroupinx(k))
                        ' Find matches on the old name, ignoring case, and a new group is created
                        ' only the first time a source group is met in this call.
                        Dim cInx As Integer = cGroupList.Find(GroupName)
                        If cInx = -1 Then
                            ' For example, two objects in group "Door" with "Door1" already in the
                            ' document: the first object creates "Door2" and records Door to
                            ' Door2, and the second object finds that entry and joins "Door2" too.
                            Dim GroupNewName As String = Group_GetName(GroupName)
                            cInx = Rhino.RhinoDoc.ActiveDoc.Groups.Add(GroupNewName)
                            cGroupList.Add(New obj_GroupReplaceItem(GroupName, GroupNewName))
                            objGroupLocalList.Add(New obj_GroupReplaceItem(GroupName, GroupNewName))
                        Else
                            objGroupLocalList.Add(cGroupList.Item(cInx))
                        End If
                    Next 'k
                End If
                '-------------------------------------------------------------------------
                'Reimposto gruppo con quelli nuovi
                '-------------------------------------------------------------------------
                ObjAttr.RemoveFromAllGroups()
                ' The new group index is looked up by the new name because cInx above is not
                ' carried into this loop.
                For k As Integer = 0 To objGroupLocalList.Count - 1
                    Dim cGroupIndex As Integer = Rhino.RhinoDoc.ActiveDoc.Groups.FindName(objGroupLocalList.Item(k).NewGroupName).Index
                    ObjAttr.AddToGroup(cGroupIndex)
                Next 'k
                '-------------------------------------------------------------------------
                'Reimposto la geometria
                '-------------------------------------------------------------------------
                Dim cObjCopy = ivObjsToCopy.Item(i).DuplicateGeometry
                ' Guid.Empty keeps iovNewObjsIds aligned with the input indices, and FINE skips to
                ' the next object without counting it.
                If cObjCopy Is Nothing Then iovNewObjsIds.Add(Guid.Empty) : GoTo FINE
                '-------------------------------------------------------------------------
                'Aggiungo nel modello
                '-------------------------------------------------------------------------
                Dim cObjGuid As Guid = Rhino.RhinoDoc.ActiveDoc.Objects.Add(cObjCopy, ObjAttr)
                ' An empty Guid from Add means the object was not added to the document.
                If cObjGuid = Guid.Empty Then iovNewObjsIds.Add(Guid.Empty) : GoTo FINE
                Dim cObjCopyed = Rhino.RhinoDoc.ActiveDoc.Objects.Find(cObjGuid)
                If cObjCopyed Is Nothing Then iovNewObjsIds.Add(Guid.Empty) : GoTo FINE
                'Memorizzo
                iovNewObjsIds.Add(cObjGuid)
                ' Counted only after the new object is confirmed by Find, so the return value
                ' matches the non-empty entries in iovNewObjsIds.
                cNobjAdded += 1
FINE:
            Next 'i
        Catch ex As Exception
        End Try
        '-----------------------------------------------------------------------
        'reso
        '-----------------------------------------------------------------------
        Return cNobjAdded
    End Function
End Class

''' <summary>
''' Keeps the old-to-new group name pairs built while copying objects.
''' </summary>
Public NotInheritable Class obj_GroupReplaceList
    Inherits List(Of obj_GroupReplaceItem)
    ''' <summary>
    ''' Returns the index of the first pair whose old name matches, ignoring case, or -1 when none
    ''' does.
    ''' </summary>
    Function Find(ByVal ivOldGroupName As String) As Integer
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).OldGroupName.ToUpper = ivOldGroupName.ToUpper Then Return i
        Next
        Return -1
    End Function
End Class
''' <summary>
''' An immutable pair of a source group name and the new group name that replaces it.
''' </summary>
Public NotInheritable Class obj_GroupReplaceItem
    Private _OldGroupName As String
    Private _NewGroupName As String
    Sub New(ByVal ivOldGroupName As String, ByVal ivNewGroupName As String)
        _OldGroupName = ivOldGroupName
        _NewGroupName = ivNewGroupName
    End Sub
    ReadOnly Property OldGroupName As String
        Get
            Return _OldGroupName
        End Get
    End Property
    ReadOnly Property NewGroupName As String
        Get
            Return _NewGroupName
        End Get
    End Property
End Class
''' <summary>
''' Saves the current ortho, osnap and cursor tooltip settings and applies new values. RestoreStates
''' writes the saved values back, so callers must call it afterwards or the changed settings stay in
''' effect.
''' </summary>
Public NotInheritable Class obj_OsnapStates_CursorTooltip
    Private _EnabledOrtho As Boolean
    Private _StateDistancePane As Boolean
    Private _StateOsnapPane As Boolean
    Private _StatePointPane As Boolean
    Private _StateTooltips As Boolean
    Private _StateOsnapModes As Rhino.ApplicationSettings.OsnapModes
    Private _EnabledOsnap As Boolean
    Sub New(ByVal ivOrtho As Boolean, ByVal ivStateOsnapModes As Rhino.ApplicationSettings.OsnapModes, _
            ByVal ivDistancePane As Boolean, ByVal ivOsnapPane As Boolean, ByVal ivStatePointPane As Boolean, _
            ByVal ivStateTooltips As Boolean)
        '------------------------------------------------------------------------------
        'Init param
        '------------------------------------------------------------------------------
        _EnabledOrtho = Rhino.ApplicationSettings.ModelAidSettings.Ortho 'memorizzo stato
        ' Each setting is read into its field before being overwritten, so the constructor's own
        ' changes never reach the snapshot.
        Rhino.ApplicationSettings.ModelAidSettings.Ortho = ivOrtho 'Abilito/Disabilito

        _StateDistancePane = Rhino.ApplicationSettings.CursorTooltipSettings.DistancePane
        Rhino.ApplicationSettings.CursorTooltipSettings.DistancePane = ivDistancePane

        _StateOsnapPane = Rhino.ApplicationSettings.CursorTooltipSettings.OsnapPane
        Rhino.ApplicationSettings.CursorTooltipSettings.OsnapPane = ivOsnapPane

        _StatePointPane = Rhino.ApplicationSettings.CursorTooltipSettings.PointPane
        Rhino.ApplicationSettings.CursorTooltipSettings.PointPane = ivStatePointPane

        _StateTooltips = Rhino.ApplicationSettings.CursorTooltipSettings.TooltipsEnabled
        Rhino.ApplicationSettings.CursorTooltipSettings.TooltipsEnabled = ivStateTooltips

        _StateOsnapModes = Rhino.ApplicationSettings.ModelAidSettings.OsnapModes
        Rhino.ApplicationSettings.ModelAidSettings.OsnapModes = ivStateOsnapModes

        _EnabledOsnap = Rhino.ApplicationSettings.ModelAidSettings.Osnap
        ' Osnap is always switched on, whatever arguments are passed; the previous value was saved
        ' just above.
        Rhino.ApplicationSettings.ModelAidSettings.Osnap = True
    End Sub
    ''' <summary>
    ''' Writes back every value saved by the constructor. Calling it more than once writes the same
    ''' snapshot again.
    ''' </summary>
    Public Sub RestoreStates()
        Rhino.ApplicationSettings.CursorTooltipSettings.DistancePane = _StateDistancePane
        Rhino.ApplicationSettings.CursorTooltipSettings.OsnapPane = _StateOsnapPane
        Rhino.ApplicationSettings.CursorTooltipSettings.PointPane = _StatePointPane
        Rhino.ApplicationSettings.CursorTooltipSettings.TooltipsEnabled = _StateTooltips
        Rhino.ApplicationSettings.ModelAidSettings.OsnapModes = _StateOsnapModes
        Rhino.ApplicationSettings.ModelAidSettings.Osnap = _EnabledOsnap
        Rhino.ApplicationSettings.ModelAidSettings.Ortho = _EnabledOrtho
    End Sub
End Class

Partial Public NotInheritable Class obj_CommandList
    Implements IDisposable
    ''' <summary>
    ''' Set once Dispose has run, so repeated calls do nothing.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' The only resource released by Dispose; it wraps a zero handle.
    ''' </summary>
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    '---------------------------------------------------------------------------------------------
    'Data
    '---------------------------------------------------------------------------------------------
    Private _objlist As List(Of obj_CommandItem)
    '------------------------------------------------------------------------------------------------
    Sub New()
        ' If list creation throws, _objlist is left Nothing, and IsValid then reports False.
        Try
            InitializeMe()
        Catch ex As Exception
            _objlist = Nothing
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Copy constructor: builds a new obj_CommandItem from each source item through that class's
    ''' own constructor. A Nothing source gives an empty list, and an exception leaves _objlist
    ''' Nothing.
    ''' </summary>
    Sub New(ByVal item As obj_CommandList)
        Try
            InitializeMe()
            If item IsNot Nothing Then
                For i As Integer = 0 To item.Count - 1
                    Dim newItem As New obj_CommandItem(item(i))
                    _objlist.Add(newItem)
                Next 'i
            End If
        Catch ex As Exception
            _objlist = Nothing
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Compares using the class's default linear and angular tolerances.
    ''' </summary>
    Overrides Function Equals(ByVal obj As Object) As Boolean
        Return Equals(obj, cDefaultTolerance, cDefaultToleranceAngle)
    End Function
    ''' <summary>
    ''' True when obj is an obj_CommandList with as many commands, each equal within the tolerances
    ''' to the one at its index.
    ''' </summary>
    Overloads Function Equals(ByVal obj As Object, ByVal ivTolerance As Double, ByVal ivAngleToleranceDegrees As Double) As Boolean
        Dim item As obj_CommandList = TryCast(obj, obj_CommandList)
        ' Lists of different length are never equal, so the loop below can index both lists by the
        ' same position.
        If item Is Nothing OrElse item.Count <> Count Then Return False
        For i As Integer = 0 To Count - 1
            If Not _objlist.Item(i).Equals(item(i), ivTolerance, ivAngleToleranceDegrees) Then Return False
        Next 'i
        Return True
    End Function
    Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Standard dispose pattern: the handle is freed only on an explicit Dispose, and the flag is
    ''' set in either case.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If _disposed = True Then Exit Sub
        If disposing Then
            _handle.Dispose()
            ' Free other state (managed objects).
        End If
        _disposed = True
    End Sub
    Default Public Property Item(ByVal index As Integer) As obj_CommandItem
        Get
            ' An out-of-range index in the getter returns Nothing instead of throwing; the setter
            ' has no such check.
            If index < 0 Or index > _objlist.Count - 1 Then Return Nothing
            Return _objlist.Item(index)
        End Get
        Set(ByVal value As obj_CommandItem)
            _objlist.Item(index) = value
        End Set
    End Property
    ReadOnly Property Count As Integer
        Get
            Return _objlist.Count
        End Get
    End Property
    ''' <summary>
    ''' False when the list is missing, when any item reports itself invalid, or on an exception. An
    ''' empty list is valid.
    ''' </summary>
    Function IsValid() As Boolean
        Try
            If _objlist Is Nothing Then Return False
            For i As Integer = 0 To _objlist.Count - 1
                If _objlist.Item(i).IsValid = False Then Return False
            Next 'i
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Writes a root element named after the runtime type, then a Version element, then one element
    ''' per command named item1, item2 and so on. Each holds that item's own XML at the given
    ''' decimal resolution. Returns Nothing on an exception.
    ''' </summary>
    Function ToXML(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim Element = Me.GetType.Name
            Dim cSer = "<" & Element & ">" & Environment.NewLine
            Dim itemVersion = "Version"
            ' The running application's version is stored here; ParseXML accepts only a major
            ' version of 7.
            cSer &= "<" & itemVersion & ">" & My.Application.Info.Version.ToString & "</" & itemVersion & ">" & Environment.NewLine
            For i As Integer = 0 To Count - 1
                ' The numbering starts at 1, matching the cIndex start value in ParseXML.
                cSer &= "<item" & (i + 1).ToString & ">" & Environment.NewLine
                cSer &= _objlist.Item(i).ToXML(ivDecimalResolution) & Environment.NewLine
                cSer &= "</item" & (i + 1).ToString & ">" & Environment.NewLine
            Next
            cSer &= "</" & Element & ">"
            Return cSer
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    Sub Add(ByVal item As obj_CommandItem)
        _objlist.Add(item)
    End Sub
    Sub Clear()
        _objlist.Clear()
    End Sub
    ''' <summary>
    ''' Fills item from XML written by ToXML. It returns True once the Version element has major 7
    ''' and no further numbered item element is found. A missing or other version, or an exception,
    ''' sets item to Nothing and returns False.
    ''' </summary>
    Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As obj_CommandList) As Boolean
        Try
            'Funzione 
            Dim ris As New obj_CommandList
            ' item starts as an empty list so that a valid document with no items still returns
            ' True with an empty result.
            item = New obj_CommandList 'se torna un item non serializzato
            Dim ivPointer As Integer = 0
            '---------------------------------------------------------------------------------------------
            'Check version
            '---------------------------------------------------------------------------------------------
            Dim cVersionStr = lib_XML.GetElement(ivPointer, "Version", ivXMLContent)
            Dim cVersionNumber As Version = Nothing
            If Version.TryParse(cVersionStr, cVersionNumber) = True AndAlso cVersionNumber.Major = 7 Then
                Dim cIndex As Integer = 1
                Dim cPointer As Integer = 0
ricerca:
                ' Elements are requested by their growing number, item1, item2 and so on, until
                ' one is not found.
                Dim cSubContent = lib_XML.GetElement(cPointer, "item" & cIndex.ToString, ivXMLContent)
                ' A Nothing result ends the search and counts as success.
                If cSubContent IsNot Nothing Then
                    cIndex += 1
                    Dim cObjFind As obj_CommandItem = Nothing
                    ' An item that fails to parse is skipped, but the numbering still advances, so
                    ' later items are still read.
                    If obj_CommandItem.ParseXML(cSubContent, cObjFind) Then item.Add(cObjFind)
                    GoTo ricerca
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try
        ' Reached on a version mismatch or an exception; item is cleared so the caller cannot use
        ' a partial list.
        item = Nothing
        Return False
    End Function
    ''' <summary>
    ''' Creates the empty backing list, which every other member relies on.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _objlist = New List(Of obj_CommandItem)
    End Sub
End Class
