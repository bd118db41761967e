''' <summary>
''' Holds one point as three double coordinates and converts it to and from two text forms: an
''' apostrophe-separated line written by ToString and read by TryParse, and an XML fragment written
''' by ToXML and read by ParseXML. Each constructor first runs InitializeMe, which sets every
''' coordinate to 0, and then copies any values it was given. If that throws, X becomes NaN so
''' IsValid reports False. NaN marks an unset coordinate, as the Unset property shows. Equality
''' compares coordinates within a tolerance through lib_Math.IsOnTolerance rather than exactly, and
''' obj_SampleList relies on that for Remove and IndexOf.
''' </summary>
Public NotInheritable Class obj_Sample
    Implements IDisposable

#Region " Contructors & Destructors"

    Public Sub New()
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception
        End Try
        ' Reached only when initialization throws; the NaN makes IsValid return False so callers
        ' can spot the failed object.
        _X = Double.NaN
    End Sub
    Public Sub New(ByVal item As obj_Sample)
        Try
            InitializeMe()
            ' A Nothing source leaves the copy at 0,0,0, as set by InitializeMe.
            If item IsNot Nothing Then
                _X = item.X
                _Y = item.Y
                _Z = item.Z
            End If
            Exit Sub
        Catch ex As Exception
        End Try
        _X = Double.NaN
    End Sub
    Public Sub New(ByVal ivX As Double, ByVal ivY As Double, ByVal ivZ As Double)
        Try
            InitializeMe()
            _X = ivX
            _Y = ivY
            _Z = ivZ
            Exit Sub
        Catch ex As Exception
        End Try
        _X = Double.NaN
    End Sub

    Public Overrides Function ToString() As String
        Return Me.ToString(cDefaultDecimalResolution)
    End Function
    Public Overloads Function ToString(ivDecimalResolution As Integer) As String
        Try
            ToString = String.Empty

            ' Coordinates come out in the form X'Y'Z, each formatted to ivDecimalResolution
            ' decimals; TryParse splits on the same apostrophe, so this string can be read back.
            ToString &= torleRex.lib_Math.FormatNumber(_X, ivDecimalResolution) & "'"
            ToString &= torleRex.lib_Math.FormatNumber(_Y, ivDecimalResolution) & "'"
            ToString &= torleRex.lib_Math.FormatNumber(_Z, ivDecimalResolution)

        Catch
            ' A formatting failure yields Nothing rather than a partial string.
            Return Nothing
        End Try
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' The one-argument overload is the one List(Of obj_Sample) calls, so lookups in
        ' obj_SampleList match within cDefaultTolerance.
        Return Me.Equals(obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an obj_Sample whose values lie within ivTolerance of these.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        Dim item As obj_Sample = TryCast(obj, obj_Sample)
        If item Is Nothing Then Return False
        ' Every coordinate must individually come back as OnTolerance; any other result for any of
        ' the three makes the points unequal.
        Return torleRex.lib_Math.IsOnTolerance(_X, item.X, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Y, item.Y, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Z, item.Z, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance
    End Function

    '  ------------ Scipt from Tutorial

    Private _disposed As Boolean = False
    ''' <summary>
    ''' The handle wraps IntPtr.Zero with ownership set to True, and it is the only resource Dispose
    ''' releases.
    ''' </summary>
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(System.IntPtr.Zero, True)

    ' Public implementation of Dispose pattern callable by consumers.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' Protected implementation of Dispose pattern.
    Protected Sub Dispose(disposing As Boolean)
        ' The flag makes every Dispose call after the first do nothing.
        If _disposed Then Return

        If disposing Then
            ' Dispose managed state (managed objects).
            _handle.Dispose()
        End If

        _disposed = True
    End Sub

#End Region


#Region " Properties"

    '' Data 
    Private _X As Double = 1
    Public Property X() As Double
        Get
            Return _X
        End Get
        Set(ByVal value As Double)
            _X = value
        End Set
    End Property

    ''' <summary>
    ''' The initial 1 on each coordinate field is overwritten by InitializeMe during construction,
    ''' so a new instance starts at 0 rather than 1.
    ''' </summary>
    Private _Y As Double = 1
    Public Property Y() As Double
        Get
            Return _Y
        End Get
        Set(ByVal value As Double)
            _Y = value
        End Set
    End Property

    Private _Z As Double = 1
    Public Property Z() As Double
        Get
            Return _Z
        End Get
        Set(ByVal value As Double)
            _Z = value
        End Set
    End Property

#End Region


#Region " Methods"

    Public Sub DefaultProperties()
        Try


        Catch ex As Exception
        End Try
    End Sub

    Public Function IsValid() As Boolean
        Try
            ' Any NaN coordinate, as produced by Unset or a failed constructor, makes the point
            ' invalid; Exit Function returns the default False.
            If Double.IsNaN(_X) Then Exit Function
            If Double.IsNaN(_Y) Then Exit Function
            If Double.IsNaN(_Z) Then Exit Function
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    '' XML DOCs --------------------------------------------

    Public Function ToXML(ivDecimalResolution As Integer) As String

        Try

            ' The root element takes the runtime type name, giving an obj_Sample tag, which
            ' obj_SampleList.ParseXML searches for by that exact name.
            Dim lPrm As String = Me.GetType.Name
            Dim lXML As String = "<" & lPrm & ">" & System.Environment.NewLine

            lPrm = "Version"
            ' The running application's version is stored so that ParseXML can refuse content
            ' whose major version is not 7.
            lXML &= "<" & lPrm & ">" & My.Application.Info.Version.ToString & "</" & lPrm & ">" & System.Environment.NewLine

            ' .Data
            lPrm = "X"
            lXML &= "<" & lPrm & ">" & torleRex.lib_Math.FormatNumber(_X, ivDecimalResolution) & "</" & lPrm & ">" & System.Environment.NewLine
            lPrm = "Y"
            lXML &= "<" & lPrm & ">" & torleRex.lib_Math.FormatNumber(_Y, ivDecimalResolution) & "</" & lPrm & ">" & System.Environment.NewLine
            lPrm = "Z"
            lXML &= "<" & lPrm & ">" & torleRex.lib_Math.FormatNumber(_Z, ivDecimalResolution) & "</" & lPrm & ">" & System.Environment.NewLine

            lXML &= "</" & Me.GetType.Name & ">"

            Return lXML

        Catch
            Return Nothing
        End Try

    End Function

    '' NEW ----------------------------------------------------

    Public Shared ReadOnly Property Unset() As obj_Sample
        Get
            ' Builds a new instance on every call, so a caller may change the returned point
            ' without affecting later reads of Unset or Origin.
            Return New obj_Sample(Double.NaN, Double.NaN, Double.NaN)
        End Get
    End Property
    Public Shared ReadOnly Property Origin() As obj_Sample
        Get
            Return New obj_Sample(0, 0, 0)
        End Get
    End Property

    Public Shared Function TryParse(ivString As String, ByRef item As obj_Sample) As Boolean

        Try

            '[0] check if STR is EMPTY 
            If String.IsNullOrWhiteSpace(ivString) Then GoTo Skip

            '[1] Create new OBJ 
            item = New obj_Sample
            ' For example "1.5'2'3" splits into three parts and parses to X 1.5, Y 2, Z 3, while
            ' "1'2" gives two parts and fails.
            Dim lArr() As String = ivString.Split(Char.Parse("'"))

            '[1]
            If lArr Is Nothing OrElse lArr.Length <> 3 Then GoTo Skip

            '[2]
            If Not torleRex.lib_Math.DoubleTryParse(lArr(0), item.X) Then GoTo Skip
            ' Each coordinate property is passed ByRef, so Visual Basic writes the parsed value
            ' back through the setter after the call returns.
            If Not torleRex.lib_Math.DoubleTryParse(lArr(1), item.Y) Then GoTo Skip
            If Not torleRex.lib_Math.DoubleTryParse(lArr(2), item.Z) Then GoTo Skip

            '[3] is Valid state
            Return True

        Catch
        End Try

Skip:
        ' Every failure, whether blank input, a wrong part count, an unparseable number or an
        ' exception, leaves item as Nothing rather than half filled.
        item = Nothing
        Return False

    End Function

    Public Shared Function ParseXML(ivXMLContent As String, ByRef item As obj_Sample) As Boolean
        Try
            ' lItem is a freshly initialized sample whose 0 coordinates act as the fallbacks
            ' below.
            Dim lItem As New obj_Sample

            item = New obj_Sample

            Dim lTMP As String
            Dim lPos As Integer

            '[0] check the Version
            lPos = 0
            lTMP = torleRex.lib_XML.GetElement(lPos, "Version", ivXMLContent)
            Dim lVersion As Version = Nothing
            ' A missing or unparseable Version element falls through to the end, returning False
            ' with item set to Nothing.
            If Version.TryParse(lTMP, lVersion) Then

                ' Only major version 7 is read. A missing or unreadable coordinate takes the
                ' default of lItem.
                If lVersion.Major = 7 Then

                    ' GetElement advances lPos, so it is reset to 0 before each lookup; every
                    ' search then starts at the beginning and element order does not matter.
                    lPos = 0
                    lTMP = torleRex.lib_XML.GetElement(lPos, "X", ivXMLContent)
                    If Not torleRex.lib_Math.DoubleTryParse(lTMP, item.X) Then item.X = lItem.X

                    lPos = 0
                    lTMP = torleRex.lib_XML.GetElement(lPos, "Y", ivXMLContent)
                    If Not torleRex.lib_Math.DoubleTryParse(lTMP, item.Y) Then item.Y = lItem.Y

                    lPos = 0
                    lTMP = torleRex.lib_XML.GetElement(lPos, "Z", ivXMLContent)
                    If Not torleRex.lib_Math.DoubleTryParse(lTMP, item.Z) Then item.Z = lItem.Z

                    Return True
                End If

            End If
        Catch
        End Try
        item = Nothing
        Return False
    End Function

    Private Sub InitializeMe()
        ' On Error Resume Next lets the later steps run even if one fails, so the coordinates are
        ' still zeroed.
        On Error Resume Next
        Me.DefaultProperties()
        Me.X = 0
        Me.Y = 0
        Me.Z = 0
    End Sub

#End Region

End Class
