' Holds one grading-system entry (an Id, a user name, a minimum and maximum, and an LWH increment
' with length, width and height) and converts it to and from two text forms. ToString and TryParse
' use one tilde-separated line, while ToXML and ParseXML use XML elements tagged with the
' application version. InitializeMe supplies the defaults that the parameterless constructor,
' DefaultProperties and both parsers start from. IsValid decides whether an entry is usable, and
' keeping "~" out of UserName is what lets the delimited form split back into the right fields.
Imports torleRex

Public NotInheritable Class obj_GradingSystemItem
    Implements IDisposable
    ''' <summary>
    ''' Set once the first Dispose call has run, so _handle is disposed at most once.
    ''' </summary>
    Private _disposed As Boolean = False
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    Private _Id As Guid
    Private _UserName As String
    Private _Minimum As Double
    Private _Maximum As Double
    Private _Increments As LWH

    ''' <summary>
    ''' Takes the InitializeMe defaults; LWH.Unset is only reached if InitializeMe throws.
    ''' </summary>
    Public Sub New()
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception

        End Try
        _Increments = LWH.Unset
    End Sub
    ''' <summary>
    ''' Copy constructor: it does not call InitializeMe, so a Nothing source leaves every field at
    ''' its type default, including Increments as Nothing.
    ''' </summary>
    Public Sub New(ByVal item As obj_GradingSystemItem)
        Try
            If item IsNot Nothing Then
                _Id = item.Id
                _UserName = item.UserName
                ' A new LWH is built from the source's increments, so the two items do not share
                ' one object; Nothing or invalid increments leave this field Nothing.
                If item._Increments IsNot Nothing AndAlso item._Increments.IsValid Then _Increments = New LWH(item._Increments)
                _Minimum = item.Minimum
                _Maximum = item.Maximum
            End If
            Exit Sub
        Catch ex As Exception

        End Try
        _Increments = LWH.Unset
    End Sub
    Public Sub New(ByVal ivUserName As String, ByVal ivIncrementsX As Decimal, ByVal ivIncrementsY As Decimal, ByVal ivIncrementsZ As Decimal)
        Try
            InitializeMe()
            _Id = Guid.NewGuid
            _UserName = ivUserName
            Dim X As Double
            Dim Y As Double
            Dim Z As Double
            ' If any conversion fails, the Id and UserName already set are kept but Increments
            ' becomes LWH.Unset.
            If Not lib_Math.DoubleTryParse(ivIncrementsX, X) Then Exit Try
            If Not lib_Math.DoubleTryParse(ivIncrementsY, Y) Then Exit Try
            If Not lib_Math.DoubleTryParse(ivIncrementsZ, Z) Then Exit Try
            _Increments = New LWH(X, Y, Z)
            Exit Sub
        Catch ex As Exception

        End Try
        _Increments = LWH.Unset
    End Sub
    Public Overrides Function ToString() As String
        Return ToString(cDefaultDecimalResolution)
    End Function
    ''' <summary>
    ''' Produces "Id~UserName~Increments~Minimum~Maximum", the five-field layout TryParse reads. Any
    ''' exception, such as Increments being Nothing after the copy constructor, yields Nothing.
    ''' </summary>
    Public Overloads Function ToString(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim out As String = _Id.ToString & "~"
            out &= _UserName & "~"
            ' Increments get twice the resolution of the range values. For example, a resolution
            ' of 2 formats Minimum and Maximum to 2 decimals and passes 4 to LWH.ToString.
            out &= _Increments.ToString(ivDecimalResolution * 2) & "~"
            out &= lib_Math.FormatNumber(_Minimum, ivDecimalResolution) & "~"
            out &= lib_Math.FormatNumber(_Maximum, ivDecimalResolution)
            Return out
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Only a call with disposing True releases _handle; either call path marks the object
    ''' disposed.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If _disposed Then Return
        If disposing Then
            _handle.Dispose()
        End If
        _disposed = True
    End Sub


    Public Property Id() As Guid
        Get
            Return _Id
        End Get
        Set(ByVal value As Guid)
            _Id = value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property
    Public Property Minimum() As Double
        Get
            Return _Minimum
        End Get
        Set(ByVal value As Double)
            _Minimum = value
        End Set
    End Property
    Public Property Maximum() As Double
        Get
            Return _Maximum
        End Get
        Set(ByVal value As Double)
            _Maximum = value
        End Set
    End Property
    Public Property Increments() As LWH
        Get
            Return _Increments
        End Get
        Set(ByVal value As LWH)
            _Increments = value
        End Set
    End Property
    ''' <summary>
    ''' Returns True only for a non-empty Id, a non-blank UserName without "~", valid increments,
    ''' and increments that are not zero in all three dimensions.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _Id = Nothing Then Exit Try
            If _Id = Guid.Empty Then Exit Try
            If String.IsNullOrWhiteSpace(_UserName) Then Exit Try
            ' A "~" in the name would add fields when the ToString output is split, and TryParse
            ' would then reject it.
            If Not _UserName.IndexOf("~") < 0 Then Exit Try
            If Not _Increments.IsValid Then Exit Try
            If _Increments.Length = 0 And _Increments.Width = 0 And _Increments.Height = 0 Then Exit Try
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Wraps each field in an element named after it inside a root element named after the runtime
    ''' type. The increments are nested as LWH's own XML, and values are written without any
    ''' escaping.
    ''' </summary>
    Public Function ToXML(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim ClassName As String = Me.GetType.Name
            Dim out As String = "<" & ClassName & ">" & Environment.NewLine
            Dim Element As String = "Version"
            ' ParseXML reads this version back and accepts only major version 7.
            out &= "<" & Element & ">" & My.Application.Info.Version.ToString & "</" & Element & ">" & Environment.NewLine
            Element = "Id"
            out &= "<" & Element & ">" & _Id.ToString & "</" & Element & ">" & Environment.NewLine
            Element = "UserName"
            out &= "<" & Element & ">" & _UserName & "</" & Element & ">" & Environment.NewLine
            Element = "Minimum"
            out &= "<" & Element & ">" & lib_Math.FormatNumber(_Minimum, ivDecimalResolution) & "</" & Element & ">" & Environment.NewLine
            Element = "Maximum"
            out &= "<" & Element & ">" & lib_Math.FormatNumber(_Maximum, ivDecimalResolution) & "</" & Element & ">" & Environment.NewLine
            Dim ValueXML As String = _Increments.ToXML(ivDecimalResolution)
            Element = "Increments"
            out &= "<" & Element & ">" & Environment.NewLine & ValueXML & Environment.NewLine & "</" & Element & ">" & Environment.NewLine
            out &= "</" & ClassName & ">"
            Return out
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns a fresh InitializeMe-default item, which the parsers use as a source of fallback
    ''' values.
    ''' </summary>
    Public Shared Function DefaultProperties() As obj_GradingSystemItem
        Dim item As New obj_GradingSystemItem
        Return item
    End Function

    ''' <summary>
    ''' On success, item holds the parsed entry; on any failure, item is set to Nothing and False is
    ''' returned.
    ''' </summary>
    Public Shared Function TryParse(ByVal ivString As String, ByRef item As obj_GradingSystemItem) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then Exit Try
            item = New obj_GradingSystemItem
            Dim Sz As String() = ivString.Split(Char.Parse("~"))
            If Sz Is Nothing Then Exit Try
            ' Five fields carry the minimum and maximum, while three fields (Id, name, increments)
            ' are also accepted.
            If Not (Sz.Length = 5 Or Sz.Length = 3) Then Exit Try
            ' VB passes a property ByRef by copying the result back through its setter, so the
            ' parsed Guid lands in item.Id.
            If Not Guid.TryParse(Sz(0), item.Id) Then Exit Try
            item.UserName = Sz(1)
            If Not LWH.TryParse(Sz(2), item.Increments) Then Exit Try
            ' With only three fields, Minimum and Maximum keep the defaults 1 and 50 from
            ' InitializeMe.
            If Sz.Length = 5 Then
                If Not lib_Math.DoubleTryParse(Sz(3), item.Minimum) Then Exit Try
                If Not lib_Math.DoubleTryParse(Sz(4), item.Maximum) Then Exit Try
            End If
            Return True
        Catch ex As Exception

        End Try
        item = Nothing
        Return False
    End Function
    ''' <summary>
    ''' Only XML whose Version has major number 7 is read; any other or unparseable version returns
    ''' False with item set to Nothing.
    ''' </summary>
    Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As obj_GradingSystemItem) As Boolean
        Try
            Dim Def As obj_GradingSystemItem = DefaultProperties()
            item = New obj_GradingSystemItem
            Dim Index As Integer = 0
            Dim Element As String = "Version"
            Dim ValueXML As String
            Dim Version As Version
            ValueXML = lib_XML.GetElement(Index, Element, ivXMLContent)
            Version = Nothing
            If Not Version.TryParse(ValueXML, Version) Then Exit Try
            If Version.Major = 7 Then
                Index = 0
                Element = "Id"
                ValueXML = lib_XML.GetElement(Index, Element, ivXMLContent)
                Dim Value As String = ValueXML
                Dim i As Guid
                If Value IsNot Nothing AndAlso Value.Length > 0 Then
                    Guid.TryParse(Value, i)
                    item.Id = i
                End If
                ' The fallback is Def.Id, which is Guid.Empty, so a missing Id still returns True
                ' but leaves an item that IsValid rejects.
                If item.Id = Guid.Empty Then item.Id = Def.Id
                Index = 0
                Element = "UserName"
                ValueXML = lib_XML.GetElement(Index, Element, ivXMLContent)
                Value = ValueXML
                item.UserName = Value
                ' The same reasoning applies to the name: a blank name or one containing "~" falls
                ' back to Nothing.
                If String.IsNullOrWhiteSpace(item.UserName) OrElse Not item.UserName.IndexOf("~") < 0 Then item.UserName = Def.UserName
                Index = 0
                Element = "Minimum"
                ValueXML = lib_XML.GetElement(Index, Element, ivXMLContent)
                If Not lib_Math.DoubleTryParse(ValueXML, item.Minimum) Then item.Minimum = Def.Minimum
                Index = 0
                Element = "Maximum"
                ValueXML = lib_XML.GetElement(Index, Element, ivXMLContent)
                If Not lib_Math.DoubleTryParse(ValueXML, item.Maximum) Then item.Maximum = Def.Maximum
                Index = 0
                Element = "Increments"
                ValueXML = lib_XML.GetElement(Index, Element, ivXMLContent)
                If Not LWH.ParseXML(ValueXML, item.Increments) Then item.Increments = Def.Increments
                ' This second check also replaces increments that parsed but are invalid, not just
                ' ones that failed to parse.
                If item.Increments Is Nothing OrElse Not item.Increments.IsValid Then item.Increments = Def.Increments
                Return True
            End If
        Catch ex As Exception

        End Try
        item = Nothing
        Return False
    End Function
    ''' <summary>
    ''' With On Error Resume Next, a failing assignment is skipped and the rest still run, so this
    ''' sub does not throw to its callers.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _Id = Guid.Empty
        _UserName = Nothing
        _Minimum = 1
        _Maximum = 50
        _Increments = New LWH
    End Sub
End Class
