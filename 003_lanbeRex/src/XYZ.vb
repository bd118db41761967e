' Two mutable triples of doubles: XYZ holds a coordinate or vector, and LWH holds a length, width
' and height, and each converts to and from Rhino's Point3d. Each constructor first zeroes all
' three values and then copies its input. A failed build sets the first value to NaN, and IsValid
' later reports that as invalid. ToString joins the values with apostrophes and TryParse splits
' them back, while ToXML and ParseXML form a second round trip through an element named after the
' type, whose Version tag ParseXML requires to have major number 7. Equality compares each value
' within a tolerance, not exactly.
Imports System.Windows.Forms
Imports Microsoft.Win32.SafeHandles
Imports Rhino.Geometry
Imports torleRex

''' <summary>
''' Mutable reference type: Reverse, Transform and the property setters change the instance in
''' place, so every holder of a shared instance sees those changes.
''' </summary>
Public NotInheritable Class XYZ

    Implements System.IDisposable

#Region "Friend variables"
    ''' <summary>
    ''' Set once by Dispose(Boolean), so every Dispose call after the first does nothing.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Wraps a zero handle and owns it; Dispose(True) disposes it.
    ''' </summary>
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Yields (0,0,0); if initialization throws, X becomes NaN so IsValid returns False.
    ''' </summary>
    Public Sub New()

        Try
            InitializeMe()

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
' Reached only from the Catch; Exit Sub above keeps the successful path from running it, so a good
' instance is never marked NaN.
DiscardBadItem:
        _X = Double.NaN
    End Sub
    ''' <summary>
    ''' Copy constructor. A Nothing argument leaves the zeros from InitializeMe, so New XYZ(Nothing)
    ''' equals Origin, not Unset.
    ''' </summary>
    Public Sub New(item As XYZ)

        Try
            InitializeMe()
            If item IsNot Nothing Then
                _X = item.X
                _Y = item.Y
                _Z = item.Z
            End If

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
DiscardBadItem:
        _X = Double.NaN
    End Sub
    Public Sub New(ivX As Double, ivY As Double, ivZ As Double)

        Try
            InitializeMe()
            _X = ivX
            _Y = ivY
            _Z = ivZ

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
DiscardBadItem:
        _X = Double.NaN
    End Sub

    ''' <summary>
    ''' Copies the coordinates as they are, so Point3d.Unset carries its marker values through;
    ''' IsValid here checks only for NaN and will not flag them.
    ''' </summary>
    Public Sub New(ivPoint3d As Point3d)

        Try
            InitializeMe()
            _X = ivPoint3d.X
            _Y = ivPoint3d.Y
            _Z = ivPoint3d.Z

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
DiscardBadItem:
        _X = Double.NaN
    End Sub

    ''' <summary>
    ''' Vector components become the coordinates, so directions and positions share this one type.
    ''' </summary>
    Public Sub New(ivVector3d As Vector3d)

        Try
            InitializeMe()
            _X = ivVector3d.X
            _Y = ivVector3d.Y
            _Z = ivVector3d.Z

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
DiscardBadItem:
        _X = Double.NaN
    End Sub

#End Region

#Region "Overrides"

#Region "ToString"

    ''' <summary>
    ''' Print out the Item value.
    ''' <para>ex: </para>
    ''' <list type="bullet">
    ''' <item>Item.ToString -> 1.2345E-02'1.2345E-02'1.2345E-02</item>
    ''' </list> 
    ''' </summary>
    Public Overrides Function ToString() As String

        ' Delegates with the shared default resolution, so both overloads produce the
        ' apostrophe-separated form that TryParse reads back.
        Return ToString(cDefaultDecimalResolution)

    End Function

    ''' <summary>
    ''' Print out the Item value.
    ''' <para>ex: </para>
    ''' <list type="bullet">
    ''' <item>Item.ToString(5) -> 123.45'123.45'123.45</item>
    ''' <item>Item.ToString(2) -> 1.23'1.23'1.23</item>
    ''' </list> 
    ''' </summary>
    Public Overloads Function ToString(ivDecimalResolution As Integer) As String

        Try
            Dim rVal As String
            ' Apostrophes separate the three values; TryParse splits on the same character, so
            ' text from here parses back into an XYZ.
            rVal = lib_Math.FormatNumber(_X, ivDecimalResolution) & "'"
            rVal &= lib_Math.FormatNumber(_Y, ivDecimalResolution) & "'"
            rVal &= lib_Math.FormatNumber(_Z, ivDecimalResolution)
            Return rVal
        Catch ex As Exception

        End Try
        ' Reached only when formatting throws; callers then receive Nothing, never a partial
        ' string.
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Uses the shared default tolerance, so two instances can be Equal without being
    ''' bit-identical.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Return Me.Equals(obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an XYZ whose coordinates lie within ivTolerance of these.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        Dim item As XYZ = TryCast(obj, XYZ)
        If item Is Nothing Then Return False
        ' All three components must report OnTolerance; AndAlso stops at the first that does not,
        ' so an X mismatch skips the Y and Z checks.
        Return torleRex.lib_Math.IsOnTolerance(_X, item.X, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Y, item.Y, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Z, item.Z, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance
    End Function

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' Releases the owned handle, then SuppressFinalize tells the runtime this instance needs
        ' no finalization.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Makes Dispose idempotent: a second call returns before touching the already disposed
        ' handle.
        If _disposed Then Return

        If disposing Then
            _handle.Dispose()
        End If

        _disposed = True

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' VB auto-properties; the language backs each with a hidden field named _X, _Y and _Z, which
    ''' the rest of the class reads and writes directly.
    ''' </summary>
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

#End Region

#Region "Functions"
    ''' <summary>
    ''' A NaN in any component marks the instance invalid, which is how Unset and failed
    ''' constructors are recognised; infinities pass this test.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If Double.IsNaN(_X) Then Return False
            If Double.IsNaN(_Y) Then Return False
            If Double.IsNaN(_Z) Then Return False
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

    Public Function ToXML(ivDecimalResolution As Integer) As String

        Try
            Dim rVal As String
            ' The root element takes the runtime type name, so the output is wrapped in an element
            ' named XYZ.
            Dim tagName As String = Me.GetType().Name
            rVal = "<" & tagName & ">" & System.Environment.NewLine

            Dim subTagName As String = "Version"
            ' Writes the running application's version; ParseXML accepts the content only when
            ' that version's major number is 7.
            rVal &= "<" & subTagName & ">" & My.Application.Info.Version.ToString & "</" & subTagName & ">" & System.Environment.NewLine

            subTagName = "X"
            ' Each value is formatted at the requested resolution, one element per line; ParseXML
            ' looks each one up by its tag name.
            rVal &= "<" & subTagName & ">" & lib_Math.FormatNumber(_X, ivDecimalResolution) & "</" & subTagName & ">" & System.Environment.NewLine
            subTagName = "Y"
            rVal &= "<" & subTagName & ">" & lib_Math.FormatNumber(_Y, ivDecimalResolution) & "</" & subTagName & ">" & System.Environment.NewLine
            subTagName = "Z"
            rVal &= "<" & subTagName & ">" & lib_Math.FormatNumber(_Z, ivDecimalResolution) & "</" & subTagName & ">" & System.Environment.NewLine

            rVal &= "</" & tagName & ">"
            Return rVal
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function Point3d() As Point3d
        Try
            ' NaN components pass into the point unchanged; DistanceTo relies on Point3d.IsValid
            ' to reject them.
            Return New Point3d(_X, _Y, _Z)
        Catch ex As Exception

        End Try
        Return Rhino.Geometry.Point3d.Unset
    End Function


    ''' <summary>
    ''' Returns NaN instead of throwing when either side is Nothing or invalid; otherwise the
    ''' Euclidean distance, e.g. (0,0,0) to (3,4,0) gives 5.
    ''' </summary>
    Public Function DistanceTo(ByVal item As XYZ) As Double
        Try
            If item Is Nothing Then Return [Double].NaN
            If item.IsValid = False Then Return [Double].NaN
            Dim pt0 = Me.Point3d
            If pt0.IsValid = False Then Return [Double].NaN
            Dim pt1 = item.Point3d
            If pt1.IsValid = False Then Return [Double].NaN
            Return pt0.DistanceTo(pt1)
        Catch Ex As Exception

        End Try
        Return [Double].NaN
    End Function
    Public Function DistanceTo(ByVal item As Point3d) As Double
        Try
            ' Point3d.Unset is rejected explicitly before the general IsValid test.
            If item = Rhino.Geometry.Point3d.Unset Then Return [Double].NaN
            If item.IsValid = False Then Return [Double].NaN
            Dim pt0 = Me.Point3d
            If pt0.IsValid = False Then Return [Double].NaN
            Return pt0.DistanceTo(item)
        Catch Ex As Exception

        End Try
        Return [Double].NaN
    End Function

    ''' <summary>
    ''' Comma-separated form, which TryParse also accepts through its comma fallback.
    ''' </summary>
    Public Function ToCommandLineString(ivDecimalResolution As Integer) As String
        Try
            Dim sX As String = lib_Math.FormatNumber(_X, ivDecimalResolution)
            Dim sY As String = lib_Math.FormatNumber(_Y, ivDecimalResolution)
            Dim sZ As String = lib_Math.FormatNumber(_Z, ivDecimalResolution)
            Return sX & "," & sY & "," & sZ
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Negates each component in place: (1,-2,3) becomes (-1,2,-3); NaN components stay NaN.
    ''' </summary>
    Public Sub Reverse()
        _X = -_X
        _Y = -_Y
        _Z = -_Z
    End Sub

    Public Sub Transform(xform As Rhino.Geometry.Transform)
        Try
            ' For the Transform structure, comparing with Nothing compares with its default,
            ' all-zero value; that transform and any invalid one leave the values unchanged.
            If xform = Nothing Then Exit Sub
            If xform.IsValid = False Then Exit Sub

            ' The values are applied as a point, so translation takes effect: translating (2,3,4)
            ' by (1,0,0) gives (3,3,4). The fields change only after the transformed point is
            ' complete.
            Dim iPoint3d As New Point3d(_X, _Y, _Z)
            iPoint3d.Transform(xform)
            _X = iPoint3d.X
            _Y = iPoint3d.Y
            _Z = iPoint3d.Z
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Shared"
    ''' <summary>
    ''' A new all-NaN instance on every access, so a caller may modify it without affecting later
    ''' Unset results.
    ''' </summary>
    Public Shared ReadOnly Property Unset() As XYZ
        Get
            Return New XYZ(Double.NaN, Double.NaN, Double.NaN)
        End Get
    End Property

    ''' <summary>
    ''' Also a fresh instance each time, so changing one does not move the origin seen by other
    ''' callers.
    ''' </summary>
    Public Shared ReadOnly Property Origin() As XYZ
        Get
            Return New XYZ(0.0, 0.0, 0.0)

        End Get
    End Property

    ''' <summary>
    ''' Accepts three values separated by apostrophes, as ToString writes them, or failing that by
    ''' commas, as ToCommandLineString writes them. On any failure item becomes Nothing and the
    ''' result is False.
    ''' </summary>
    Public Shared Function TryParse(ivString As String, ByRef item As XYZ) As Boolean

        Try
            If String.IsNullOrWhiteSpace(ivString) Then GoTo DiscardBadItem
            item = New XYZ

            Dim pointInitArray As String()
            ' A string with no apostrophe splits into one element, which triggers the comma retry:
            ' 1,2,3 gives one part here and three below; 1'2 gives two here and one below, so it
            ' fails.
            pointInitArray = ivString.Split(Char.Parse("'"))
            If pointInitArray Is Nothing OrElse pointInitArray.Length <> 3 Then
                'try alternate comma separated value
                pointInitArray = ivString.Split(Char.Parse(","))
                If pointInitArray Is Nothing OrElse pointInitArray.Length <> 3 Then GoTo DiscardBadItem
            End If
            ' item.X is a property passed ByRef; VB copies the parsed value back into the property
            ' after the call returns.
            If lib_Math.DoubleTryParse(pointInitArray(0), item.X) = False Then GoTo DiscardBadItem
            If lib_Math.DoubleTryParse(pointInitArray(1), item.Y) = False Then GoTo DiscardBadItem
            If lib_Math.DoubleTryParse(pointInitArray(2), item.Z) = False Then GoTo DiscardBadItem
            Return True
        Catch ex As Exception

        End Try
' Shared exit for explicit rejections and for exceptions, so a half-filled item is never handed
' back.
DiscardBadItem:
        item = Nothing
        Return False
    End Function


    ''' <summary>
    ''' Parses into locals and builds the result only after all three succeed; any blank or
    ''' unparseable part leaves item as Nothing.
    ''' </summary>
    Public Shared Function TryParse(ivX As String, ivY As String, ivZ As String, ByRef item As XYZ) As Boolean
        Dim dX As Double
        Dim dY As Double
        Dim dZ As Double
        Try
            If String.IsNullOrWhiteSpace(ivX) Then GoTo DiscardBadItem
            If String.IsNullOrWhiteSpace(ivY) Then GoTo DiscardBadItem
            If String.IsNullOrWhiteSpace(ivZ) Then GoTo DiscardBadItem

            item = New XYZ

            If lib_Math.DoubleTryParse(ivX, dX) = False Then GoTo DiscardBadItem
            If lib_Math.DoubleTryParse(ivY, dY) = False Then GoTo DiscardBadItem
            If lib_Math.DoubleTryParse(ivZ, dZ) = False Then GoTo DiscardBadItem
            item = New XYZ(dX, dY, dZ)

            Return True
        Catch ex As Exception

        End Try
DiscardBadItem:
        item = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Reads content written by ToXML. With no parseable Version, or a major number other than 7,
    ''' the If is skipped and control falls through to DiscardInvalidItem, so item ends as Nothing
    ''' and False is returned.
    ''' </summary>
    Public Overloads Shared Function ParseXML(ivXMLContent As String, ByRef item As XYZ) As Boolean
        Try
            ' The default instance supplies zero for any element that is missing or unparseable,
            ' so a major-7 document returns True even with some values absent.
            Dim iXYZDefault As New XYZ
            item = New XYZ
            Dim elVal As String
            Dim iPos As Integer = 0
            elVal = lib_XML.GetElement(iPos, "Version", ivXMLContent)
            Dim iVersion As Version = Nothing
            If Version.TryParse(elVal, iVersion) = False Then GoTo DiscardInvalidItem
            If iVersion.Major = 7 Then
                ' iPos is reset before each lookup, so every element is searched from the same
                ' start whatever the previous call left in it.
                iPos = 0
                elVal = lib_XML.GetElement(iPos, "X", ivXMLContent)
                If lib_Math.DoubleTryParse(elVal, item.X) = False Then
                    item.X = iXYZDefault.X
                End If
                iPos = 0
                elVal = lib_XML.GetElement(iPos, "Y", ivXMLContent)
                If lib_Math.DoubleTryParse(elVal, item.Y) = False Then
                    item.Y = iXYZDefault.Y
                End If
                iPos = 0
                elVal = lib_XML.GetElement(iPos, "Z", ivXMLContent)
                If lib_Math.DoubleTryParse(elVal, item.Z) = False Then
                    item.Z = iXYZDefault.Z
                End If

                Return True
            End If
        Catch ex As Exception

        End Try
DiscardInvalidItem:
        item = Nothing
        Return False
    End Function

#End Region

#Region "Private Sub"

    ''' <summary>
    ''' Zeroes all three values; On Error Resume Next keeps this from throwing, so a constructor's
    ''' Catch is reached only through its own assignments.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _X = 0.0
        _Y = 0.0
        _Z = 0.0
    End Sub

#End Region

End Class

''' <summary>
''' Same layout as XYZ but for box dimensions; it has no Origin, DistanceTo, Reverse or Transform,
''' and its TryParse accepts only apostrophes.
''' </summary>
Public NotInheritable Class LWH

    Implements System.IDisposable

#Region "Friend variables"
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Wraps a zero handle owned by this instance and disposed by Dispose(True).
    ''' </summary>
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

#End Region

#Region "Constructor"

    Public Sub New()

        Try
            InitializeMe()

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
DiscardBadItem:
        _Length = Double.NaN
    End Sub
    ''' <summary>
    ''' Copy constructor; a Nothing argument leaves all three dimensions at zero.
    ''' </summary>
    Public Sub New(item As LWH)

        Try
            InitializeMe()
            If item IsNot Nothing Then
                _Length = item.Length
                _Width = item.Width
                _Height = item.Height
            End If

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
DiscardBadItem:
        _Length = Double.NaN
    End Sub
    ''' <summary>
    ''' Maps X to Length, Y to Width and Z to Height; a Nothing argument leaves all three at zero.
    ''' </summary>
    Public Sub New(item As XYZ)

        Try
            InitializeMe()
            If item IsNot Nothing Then
                _Length = item.X
                _Width = item.Y
                _Height = item.Z
            End If

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
DiscardBadItem:
        _Length = Double.NaN
    End Sub

    Public Sub New(ivLength As Double, ivWidth As Double, ivHeight As Double)

        Try
            InitializeMe()
            _Length = ivLength
            _Width = ivWidth
            _Height = ivHeight

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
DiscardBadItem:
        _Length = Double.NaN
    End Sub

    ''' <summary>
    ''' Maps the point's X, Y and Z to Length, Width and Height in that order.
    ''' </summary>
    Public Sub New(ivPoint3d As Point3d)

        Try
            InitializeMe()
            _Length = ivPoint3d.X
            _Width = ivPoint3d.Y
            _Height = ivPoint3d.Z

        Catch ex As Exception
            GoTo DiscardBadItem
        End Try
        Exit Sub
DiscardBadItem:
        _Length = Double.NaN
    End Sub

#End Region

#Region "Overrides"

#Region "ToString"

    ''' <summary>
    ''' Print out the Item value.
    ''' <para>ex: </para>
    ''' <list type="bullet">
    ''' <item>Item.ToString -> 1.2345E-02'1.2345E-02'1.2345E-02</item>
    ''' </list> 
    ''' </summary>
    Public Overrides Function ToString() As String

        ' Uses the shared default resolution, giving the apostrophe form that TryParse reads back.
        Return ToString(cDefaultDecimalResolution)

    End Function

    ''' <summary>
    ''' Print out the Item value.
    ''' <para>ex: </para>
    ''' <list type="bullet">
    ''' <item>Item.ToString(5) -> 123.45'123.45'123.45</item>
    ''' <item>Item.ToString(2) -> 1.23'1.23'1.23</item>
    ''' </list> 
    ''' </summary>
    Public Overloads Function ToString(ivDecimalResolution As Integer) As String

        Try
            Dim rVal As String
            rVal = lib_Math.FormatNumber(_Length, ivDecimalResolution) & "'"
            rVal &= lib_Math.FormatNumber(_Width, ivDecimalResolution) & "'"
            rVal &= lib_Math.FormatNumber(_Height, ivDecimalResolution)
            Return rVal
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

#End Region

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Compares within the shared default tolerance, not exactly.
        Return Me.Equals(obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an LWH whose values lie within ivTolerance of these.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        Dim item As LWH = TryCast(obj, LWH)
        If item Is Nothing Then Return False
        ' As in XYZ, all three dimensions must be within tolerance, checked in Length, Width,
        ' Height order.
        Return torleRex.lib_Math.IsOnTolerance(_Length, item.Length, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Width, item.Width, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Height, item.Height, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance
    End Function

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overloads Sub Dispose(ByVal disposing As Boolean)
        If _disposed Then Return

        If disposing Then
            _handle.Dispose()
        End If

        _disposed = True

    End Sub

#End Region

#Region "Properties"
    Public Property Length As Double
    Public Property Width As Double
    Public Property Height As Double

#End Region

#Region "Functions"
    Public Function IsValid() As Boolean
        Try
            ' A NaN dimension marks the instance invalid; zero or negative dimensions are not
            ' rejected here.
            If Double.IsNaN(_Length) Then Return False
            If Double.IsNaN(_Width) Then Return False
            If Double.IsNaN(_Height) Then Return False
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

    Public Function ToXML(ivDecimalResolution As Integer) As String

        Try
            Dim rVal As String
            Dim tagName As String = Me.GetType().Name
            rVal = "<" & tagName & ">" & System.Environment.NewLine

            Dim subTagName As String = "Version"
            ' Same version coupling as XYZ: ParseXML below accepts only major number 7.
            rVal &= "<" & subTagName & ">" & My.Application.Info.Version.ToString & "</" & subTagName & ">" & System.Environment.NewLine

            subTagName = "Length"
            rVal &= "<" & subTagName & ">" & lib_Math.FormatNumber(_Length, ivDecimalResolution) & "</" & subTagName & ">" & System.Environment.NewLine
            subTagName = "Width"
            rVal &= "<" & subTagName & ">" & lib_Math.FormatNumber(_Width, ivDecimalResolution) & "</" & subTagName & ">" & System.Environment.NewLine
            subTagName = "Height"
            rVal &= "<" & subTagName & ">" & lib_Math.FormatNumber(_Height, ivDecimalResolution) & "</" & subTagName & ">" & System.Environment.NewLine

            rVal &= "</" & tagName & ">"
            Return rVal
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function Point3d() As Point3d
        Try
            ' Length, Width and Height become the point's X, Y and Z, the same mapping
            ' New(Point3d) uses.
            Return New Point3d(_Length, _Width, _Height)
        Catch ex As Exception

        End Try
        Return Rhino.Geometry.Point3d.Unset
    End Function

#End Region

#Region "Shared"
    Public Shared ReadOnly Property Unset() As LWH
        Get
            ' A fresh all-NaN instance on each access, safe for the caller to modify.
            Return New LWH(Double.NaN, Double.NaN, Double.NaN)
        End Get
    End Property

    Public Shared Function TryParse(ivString As String, ByRef item As LWH) As Boolean

        Try
            If String.IsNullOrWhiteSpace(ivString) Then GoTo DiscardBadItem
            item = New LWH
            Dim pointInitArray As String()
            pointInitArray = ivString.Split(Char.Parse("'"))
            ' No comma fallback here, unlike XYZ.TryParse: 1,2,3 splits into one part and is
            ' rejected.
            If pointInitArray Is Nothing OrElse pointInitArray.Length <> 3 Then GoTo DiscardBadItem
            ' The ByRef property argument receives the parsed value when the call returns.
            If lib_Math.DoubleTryParse(pointInitArray(0), item.Length) = False Then GoTo DiscardBadItem
            If lib_Math.DoubleTryParse(pointInitArray(1), item.Width) = False Then GoTo DiscardBadItem
            If lib_Math.DoubleTryParse(pointInitArray(2), item.Height) = False Then GoTo DiscardBadItem
            Return True
        Catch ex As Exception

        End Try
DiscardBadItem:
        item = Nothing
        Return False
    End Function


    Public Overloads Shared Function ParseXML(ivXMLContent As String, ByRef item As LWH) As Boolean
        Try
            ' Blank input is rejected before any lookup, a check XYZ.ParseXML does not make.
            If String.IsNullOrWhiteSpace(ivXMLContent) Then GoTo DiscardInvalidItem
            item = New LWH
            Dim iLWHDefault As New LWH
            Dim elVal As String
            Dim iPos As Integer = 0
            elVal = lib_XML.GetElement(iPos, "Version", ivXMLContent)
            Dim iVersion As Version = Nothing
            If Version.TryParse(elVal, iVersion) = False Then GoTo DiscardInvalidItem
            If iVersion.Major = 7 Then
                ' Missing or unparseable dimensions fall back to zero from iLWHDefault; iPos is
                ' reset so each lookup starts from the same position.
                iPos = 0
                elVal = lib_XML.GetElement(iPos, "Length", ivXMLContent)
                If lib_Math.DoubleTryParse(elVal, item.Length) = False Then
                    item.Length = iLWHDefault.Length
                End If
                iPos = 0
                elVal = lib_XML.GetElement(iPos, "Width", ivXMLContent)
                If lib_Math.DoubleTryParse(elVal, item.Width) = False Then
                    item.Width = iLWHDefault.Width
                End If
                iPos = 0
                elVal = lib_XML.GetElement(iPos, "Height", ivXMLContent)
                If lib_Math.DoubleTryParse(elVal, item.Height) = False Then
                    item.Height = iLWHDefault.Height
                End If

                Return True
            End If
        Catch ex As Exception

        End Try
' Reached for a missing or non-7 version and for exceptions alike, leaving item as Nothing.
DiscardInvalidItem:
        item = Nothing
        Return False
    End Function

#End Region

#Region "Private Sub"

    Private Sub InitializeMe()
        ' Keeps the zeroing from throwing, so constructors reach their Catch only through their
        ' own assignments.
        On Error Resume Next
        _Length = 0.0
        _Width = 0.0
        _Height = 0.0

    End Sub

#End Region

End Class
