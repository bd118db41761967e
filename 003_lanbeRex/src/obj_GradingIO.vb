' Holds one grading setup (grading type, base dimensions, increments, size range and size list)
' and turns it to and from semicolon-separated text and XML. Every constructor first fills
' defaults through InitializeMe and then copies what it is given. ParseCSV and ParseXML each build
' a fresh instance and hand it back through a ByRef argument, or Nothing on any failure. Only data
' whose version has major number 7 is read; ToCSV and ToXML write the running application's
' version, so files written here can be read back only while that version's major number is 7.
' DoubleTryParse lets numeric fields written under different regional settings still be read.
Imports torleRex.lib_Convert
Imports torleRex.lib_Math
Imports torleRex.lib_XML
Imports Microsoft.Win32.SafeHandles
Imports System.Environment

Public NotInheritable Class obj_GradingIO

    Implements IDisposable

    ''' <summary>
    ''' Set once by Dispose so that later calls return at once.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Wraps a zero handle that it owns; the Dispose methods release only this wrapper.
    ''' </summary>
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

    Public Enum eGradingType
        ''' <summary>
        ''' Zero is the default value of the field, and IsValid rejects it.
        ''' </summary>
        Unset = 0
        BoundingBox
        LengthWidthHeight
        LengthBall
    End Enum

    ''' <summary>
    ''' If InitializeMe throws, the Return is skipped and control falls through to reset the grading
    ''' type to Unset.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        Try

            InitializeMe()
            Return

        Catch ex As Exception
            'Do nothing
        End Try

        Me.GradingType = eGradingType.Unset

    End Sub

    ''' <summary>
    ''' Copies each member of the source through its own copy constructor rather than sharing
    ''' references. A null source leaves the InitializeMe defaults in place.
    ''' </summary>
    Public Sub New(ByVal item As obj_GradingIO)

        MyBase.New()

        Try

            InitializeMe()

            ' If any member of the source is Nothing, its copy constructor may throw; the Catch
            ' then resets the grading type to Unset, and members copied before the error are kept.
            If Not item Is Nothing Then
                Me._GradingType = item.GradingType
                Me._Dimensions = New LWH(item.Dimensions)
                Me._SizeRange = New obj_GradingRange(item.SizeRange)
                Me._Increments = New LWH(item.Increments)
                Me._SizeList = New obj_SizeList(item.SizeList)
            End If

            Return

        Catch ex As Exception
            'Do nothing
        End Try

        Me.GradingType = eGradingType.Unset

    End Sub

    ''' <summary>
    ''' Always sets LengthWidthHeight as the grading type. An argument that is Nothing or fails its
    ''' own IsValid is skipped, so that member keeps its InitializeMe default instead of raising an
    ''' error.
    ''' </summary>
    Public Sub New(ByVal ivDimension As LWH, ByVal ivSizeRange As obj_GradingRange, ByVal ivIncrements As LWH, ByVal ivSizeList As obj_SizeList)

        MyBase.New()

        Try

            InitializeMe()

            Me._GradingType = eGradingType.LengthWidthHeight

            If Not ivDimension Is Nothing AndAlso
               ivDimension.IsValid Then
                Me._Dimensions = New LWH(ivDimension)
            End If

            If Not ivSizeRange Is Nothing AndAlso
               ivSizeRange.IsValid Then
                Me._SizeRange = New obj_GradingRange(ivSizeRange)
            End If

            If Not ivIncrements Is Nothing AndAlso
               ivIncrements.IsValid Then
                Me._Increments = New LWH(ivIncrements)
            End If

            If Not ivSizeList Is Nothing AndAlso
               ivSizeList.IsValid Then
                Me._SizeList = New obj_SizeList(ivSizeList)
            End If

            Return

        Catch ex As Exception
            'Do nothing
        End Try

        Me.GradingType = eGradingType.Unset

    End Sub


    ''' <summary>
    ''' Behaves like the four-argument constructor, except that the caller chooses the grading type.
    ''' Passing Unset gives an object that IsValid reports as invalid.
    ''' </summary>
    Public Sub New(ByVal ivGradingType As eGradingType, ByVal ivDimension As LWH, ByVal ivSizeRange As obj_GradingRange, ByVal ivIncrements As LWH, ByVal ivSizeList As obj_SizeList)

        MyBase.New()

        Try

            InitializeMe()

            Me._GradingType = ivGradingType

            If Not ivDimension Is Nothing AndAlso
               ivDimension.IsValid Then
                Me._Dimensions = New LWH(ivDimension)
            End If

            If Not ivSizeRange Is Nothing AndAlso
               ivSizeRange.IsValid Then
                Me._SizeRange = New obj_GradingRange(ivSizeRange)
            End If

            If Not ivIncrements Is Nothing AndAlso
               ivIncrements.IsValid Then
                Me._Increments = New LWH(ivIncrements)
            End If

            If Not ivSizeList Is Nothing AndAlso
               ivSizeList.IsValid Then
                Me._SizeList = New obj_SizeList(ivSizeList)
            End If

            Return

        Catch ex As Exception
            'Do nothing
        End Try

        Me.GradingType = eGradingType.Unset

    End Sub

    ''' <summary>
    ''' Follows the usual dispose pattern: release the handle, then keep the finalizer from running.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    Protected Sub Dispose(ByVal disposing As Boolean)

        ' Repeat calls do nothing.
        If Me._disposed Then Return

        If disposing Then
            Me._handle.Dispose()
        End If

        Me._disposed = True

    End Sub

    Private _GradingType As eGradingType
    Public Property GradingType As eGradingType
        Get
            Return _GradingType
        End Get
        Set(value As eGradingType)
            _GradingType = value
        End Set
    End Property

    Protected _Dimensions As LWH
    ''' <summary>
    ''' The setters here store the given reference unchanged, while the constructors store copies.
    ''' </summary>
    Public Property Dimensions As LWH
        Get
            Return _Dimensions
        End Get
        Set(value As LWH)
            _Dimensions = value
        End Set
    End Property

    Protected _SizeRange As obj_GradingRange
    Public Property SizeRange As obj_GradingRange
        Get
            Return _SizeRange
        End Get
        Set(value As obj_GradingRange)
            _SizeRange = value
        End Set
    End Property

    Protected _Increments As LWH
    Public Property Increments As LWH
        Get
            Return _Increments
        End Get
        Set(value As LWH)
            _Increments = value
        End Set
    End Property

    Protected _SizeList As obj_SizeList
    Public Property SizeList As obj_SizeList
        Get
            Return _SizeList
        End Get
        Set(value As obj_SizeList)
            _SizeList = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the grading type and then each member's own IsValid, in order. A member that is
    ''' Nothing throws, and the empty Catch falls through to the label, so the result is False
    ''' rather than an error.
    ''' </summary>
    Public Function IsValid() As Boolean

        Try

            If Me._GradingType = eGradingType.Unset Then GoTo invalid_entry
            If Not Me._Dimensions.IsValid Then GoTo invalid_entry
            If Not Me._SizeRange.IsValid Then GoTo invalid_entry
            If Not Me._Increments.IsValid Then GoTo invalid_entry
            If Not Me._SizeList.IsValid Then GoTo invalid_entry
            Return True

        Catch ex As Exception

        End Try

invalid_entry:
        Return False

    End Function

    ''' <summary>
    ''' Writes one record per line with ";" between fields: a Version line, GradingType, Dimensions,
    ''' Increments, SizeRange and then one obj_SizeItem line per size. The order matches the keys
    ''' ParseCSV looks for. Any error returns Nothing.
    ''' </summary>
    Public Function ToCSV(ByVal ivDecimalResolution As Integer)

        Try

            Dim outcome As String
            Dim sID As String
            Dim sValue As String

            ' Writes the running application's version, which ParseCSV later checks for major
            ' number 7.
            sValue = My.Application.Info.Version.ToString
            outcome = "Version" & ";" & sValue & NewLine

            sID = "GradingType"
            outcome = outcome & sID & ";" & Me._GradingType.ToString & NewLine

            sID = "Dimensions"
            ' ivDecimalResolution sets the number of decimals for lengths. For example, a length
            ' of 12.345 with resolution 1 is written as 12.3. FormatNumber follows the current
            ' culture, so the decimal and group separators can vary between machines.
            outcome = outcome & sID & ";" & FormatNumber(Me._Dimensions.Length, ivDecimalResolution) & ";" & FormatNumber(Me._Dimensions.Width, ivDecimalResolution) & ";" & FormatNumber(Me._Dimensions.Height, ivDecimalResolution) & NewLine

            sID = "Increments"
            outcome = outcome & sID & ";" & FormatNumber(Me._Increments.Length, ivDecimalResolution) & ";" & FormatNumber(Me._Increments.Width, ivDecimalResolution) & ";" & FormatNumber(Me._Increments.Height, ivDecimalResolution) & NewLine

            sID = "SizeRange"
            ' Range values are always written with two decimals, whatever ivDecimalResolution is.
            outcome = outcome & sID & ";" & FormatNumber(Me._SizeRange.Reference, 2) & ";" & FormatNumber(Me._SizeRange.Start, 2) & ";" & FormatNumber(Me._SizeRange.End, 2) & ";" & FormatNumber(Me._SizeRange.Step, 2) & NewLine

            sID = "obj_SizeItem"
            ' An empty size list writes no size lines. ParseCSV then rejects the file, because it
            ' needs at least one size.
            For ctr = 0 To (Me._SizeList.Count - 1)
                outcome = outcome & sID & ";" & Me._SizeList(ctr).Enabled.ToString & ";" & FormatNumber(Me._SizeList(ctr).Size, 2) & ";" & FormatNumber(Me._SizeList(ctr).Dimensions.Length, ivDecimalResolution) & ";" & FormatNumber(Me._SizeList(ctr).Dimensions.Width, ivDecimalResolution) & ";" & FormatNumber(Me._SizeList(ctr).Dimensions.Height, ivDecimalResolution) & NewLine
            Next

            Return outcome

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Wraps each member's own ToXML output in an element named after the member, all inside a root
    ''' element named after the runtime type. Any error returns Nothing.
    ''' </summary>
    Public Function ToXML(ByVal ivDecimalResolution As Integer) As String

        Try

            Dim outcome As String
            Dim sID As String
            Dim sValue As String
            Dim containerId As String

            containerId = Me.GetType().Name

            outcome = "<" & containerId & ">" & NewLine

            sID = "Version"
            sValue = My.Application.Info.Version.ToString
            outcome = outcome & "<" & sID & ">" & sValue & "</" & sID & ">" & NewLine

            sID = "GradingType"
            sValue = Me._GradingType.ToString
            outcome = outcome & "<" & sID & ">" & sValue & "</" & sID & ">" & NewLine

            sID = "Dimensions"
            outcome = outcome & "<" & sID & ">" & NewLine
            ' Each member serialises its own content; this method only adds the surrounding tags.
            outcome = outcome & Me._Dimensions.ToXML(ivDecimalResolution) & NewLine
            outcome = outcome & "</" & sID & ">" & NewLine

            sID = "Increments"
            outcome = outcome & "<" & sID & ">" & NewLine
            outcome = outcome & Me._Increments.ToXML(ivDecimalResolution) & NewLine
            outcome = outcome & "</" & sID & ">" & NewLine

            sID = "SizeRange"
            outcome = outcome & "<" & sID & ">" & NewLine
            outcome = outcome & Me._SizeRange.ToXML(ivDecimalResolution) & NewLine
            outcome = outcome & "</" & sID & ">" & NewLine

            sID = "SizeList"
            outcome = outcome & "<" & sID & ">" & NewLine
            ' No NewLine is added after the size list content, unlike the other members.
            outcome = outcome & Me._SizeList.ToXML(ivDecimalResolution)
            outcome = outcome & "</" & sID & ">" & NewLine

            outcome = outcome & "</" & containerId & ">"

            Return outcome

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Reads text in the ToCSV layout. The separator is detected from the first line, and then each
    ''' record is found by its leading key and separator. Keys can appear in any order, and for
    ''' single records only the first matching line is used. On any failure item is set to Nothing
    ''' and the result is False.
    ''' </summary>
    Public Shared Function ParseCSV(ByVal ivFileContent As String, ByRef item As obj_GradingIO) As Boolean

        Try

            If (String.IsNullOrWhiteSpace(ivFileContent)) Then GoTo invalid_entry

            item = New obj_GradingIO()

            Dim lines As String() = ivFileContent.Split(
                    NewLine
                )

            ' For each line, Trim removes surrounding whitespace, including any line-break
            ' character left over from the split.
            If lines Is Nothing OrElse lines.Length < 1 Then GoTo invalid_entry

            For ctr = 0 To lines.Length - 1
                lines(ctr) = lines(ctr).Trim
            Next

            Dim separatorChar As Char
            Dim stringParts As String()

            Dim peekChar As Integer

            For peekChar = 32 To 128
                separatorChar = Microsoft.VisualBasic.Chr(peekChar)
                stringParts = lines(0).Split(separatorChar)
                If stringParts IsNot Nothing AndAlso
                    stringParts.Length >= 2 Then
                    If stringParts(0) = "Version" Then
                        Exit For
                    End If
                End If
                ' Clearing the separator on each miss means that, once the loop ends without a
                ' match, the check below sees Nothing and rejects the content.
                separatorChar = Nothing
            Next

            If separatorChar = Nothing Then GoTo invalid_entry

            Dim index As Integer = -1

            For ctr = 0 To lines.Count - 1
                If lines(ctr).StartsWith("Version" & separatorChar.ToString) Then
                    index = ctr
                    Exit For
                End If
            Next

            If index < 0 Then GoTo invalid_entry

            stringParts = lines(index).Split(separatorChar)
            If stringParts Is Nothing OrElse
                stringParts.Length < 2 Then GoTo invalid_entry

            Dim fileVersion As Version = Nothing

            ' The literal "CSV v2" is accepted in place of a version number and is treated as the
            ' running application's version.
            If stringParts(1) = "CSV v2" Then
                fileVersion = My.Application.Info.Version
            ElseIf Not Version.TryParse(stringParts(1), fileVersion) Then
                GoTo invalid_entry
            End If

            ' Any other major version skips the whole block. Control then falls past the Try to
            ' the label, so the result is False.
            If Not fileVersion Is Nothing AndAlso fileVersion.Major = 7 Then

                index = -1

                For ctr = 0 To lines.Count - 1
                    ' "Method" is accepted as an alternative key for the grading type.
                    If lines(ctr).StartsWith("GradingType" & separatorChar.ToString) OrElse
                        lines(ctr).StartsWith("Method" & separatorChar.ToString) Then
                        index = ctr
                        Exit For
                    End If
                Next

                If index < 0 Then GoTo invalid_entry

                stringParts = lines(index).Split(separatorChar)
                If stringParts Is Nothing OrElse
                stringParts.Length < 2 Then GoTo invalid_entry

                ' Enum.TryParse accepts a member name such as "BoundingBox" or a numeric string.
                If Not [Enum].TryParse(stringParts(1), item.GradingType) Then GoTo invalid_entry

                index = -1

                For ctr = 0 To lines.Count - 1
                    If lines(ctr).StartsWith("Dimensions" & separatorChar.ToString) Then
                        index = ctr
                        Exit For
                    End If
                Next

                If index < 0 Then GoTo invalid_entry

                stringParts = lines(index).Split(separatorChar)
                If stringParts Is Nothing OrElse
                        stringParts.Length < 3 Then GoTo invalid_entry

                Dim Length As Double
                Dim Width As Double
                Dim Height As Double

                If Not DoubleTryParse(stringParts(1), Length) Then GoTo invalid_entry
                If Not DoubleTryParse(stringParts(2), Width) Then GoTo invalid_entry
                ' Height is optional. "Dimensions;10;20" gives a height of 0, and so does a third
                ' value that does not parse.
                If stringParts.Length < 4 OrElse Not DoubleTryParse(stringParts(3), Height) Then Height = 0

                item.Dimensions = New LWH(Length, Width, Height)

                index = -1

                For ctr = 0 To lines.Count - 1
                    If lines(ctr).StartsWith("Increments" & separatorChar.ToString) Then
                        index = ctr
                        Exit For
                    End If
                Next

                If index < 0 Then GoTo invalid_entry

                stringParts = lines(index).Split(separatorChar)
                If stringParts Is Nothing OrElse
                        stringParts.Length < 3 Then GoTo invalid_entry

                If Not DoubleTryParse(stringParts(1), Length) Then GoTo invalid_entry
                If Not DoubleTryParse(stringParts(2), Width) Then GoTo invalid_entry
                If stringParts.Length < 4 OrElse Not DoubleTryParse(stringParts(3), Height) Then Height = 0

                item.Increments = New LWH(Length, Width, Height)

                index = -1

                For ctr = 0 To lines.Count - 1
                    ' "Grading Range" is accepted as an alternative key for the range record.
                    If lines(ctr).StartsWith("SizeRange" & separatorChar.ToString) OrElse
                        lines(ctr).StartsWith("Grading Range" & separatorChar.ToString) Then
                        index = ctr
                        Exit For
                    End If
                Next

                If index < 0 Then GoTo invalid_entry

                stringParts = lines(index).Split(separatorChar)
                ' All four range values (reference, start, end and step) are required, and any
                ' that fails to parse rejects the whole file.
                If stringParts Is Nothing OrElse
                        stringParts.Length < 5 Then GoTo invalid_entry

                Dim Reference As Double
                Dim Start As Double
                Dim [End] As Double
                Dim [Step] As Double

                If Not DoubleTryParse(stringParts(1), Reference) Then GoTo invalid_entry
                If Not DoubleTryParse(stringParts(2), Start) Then GoTo invalid_entry
                If Not DoubleTryParse(stringParts(3), [End]) Then GoTo invalid_entry
                If Not DoubleTryParse(stringParts(4), [Step]) Then GoTo invalid_entry

                item.SizeRange = New obj_GradingRange(Reference, Start, [End], [Step])

                Dim SizeList As New obj_SizeList()

                ' Scans every line, not just the first match. "Size" is accepted as an alternative
                ' key.
                For ctr = 0 To lines.Length - 1
                    If lines(ctr).StartsWith("obj_SizeItem" & separatorChar.ToString) OrElse
                        lines(ctr).StartsWith("Size" & separatorChar.ToString) Then
                        stringParts = lines(ctr).Split(
                            separatorChar
                            )
                        ' A size line with fewer than five parts, or with a field that fails to
                        ' parse, is skipped without rejecting the file. Each field is parsed
                        ' straight into the new item through its ByRef property.
                        If stringParts IsNot Nothing And Not stringParts.Length < 5 Then
                            Dim sizeItem As New obj_SizeItem
                            If Boolean.TryParse(stringParts(1), sizeItem.Enabled) Then
                                If DoubleTryParse(stringParts(2), sizeItem.Size) Then
                                    If DoubleTryParse(stringParts(3), sizeItem.Dimensions.Length) Then
                                        If DoubleTryParse(stringParts(4), sizeItem.Dimensions.Width) Then
                                            ' Height is optional here too, defaulting to 0. It is
                                            ' assigned on every accepted row, so no value carries
                                            ' over from an earlier row or from the increments.
                                            If stringParts.Length < 6 OrElse Not DoubleTryParse(stringParts(5), Height) Then Height = 0
                                            sizeItem.Dimensions.Height = Height
                                            SizeList.Add(sizeItem)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' At least one size line must parse, or the file is rejected.
                If SizeList.Count = 0 Then GoTo invalid_entry

                item.SizeList = New obj_SizeList(SizeList)

                Return True

            End If

        Catch ex As Exception

        End Try

invalid_entry:

        item = Nothing
        Return False

    End Function

    ''' <summary>
    ''' Reads text in the ToXML layout. Each member's element content is handed to that member
    ''' type's own ParseXML, which fills the matching property through ByRef. On any failure item is
    ''' set to Nothing and the result is False.
    ''' </summary>
    Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As obj_GradingIO) As Boolean

        Try

            Dim obj As New obj_GradingIO()

            item = New obj_GradingIO()

            Dim id As Integer
            Dim sID As String
            Dim sValue As String

            id = 0
            ' The version text is required here, and unlike ParseCSV there is no "CSV v2"
            ' alternative.
            sID = GetElement(id, "Version", ivXMLContent)

            Dim fileVersion As Version = Nothing
            If Not Version.TryParse(sID, fileVersion) Then GoTo invalid_entry

            ' As with CSV, only major version 7 is read. Any other major version falls through to
            ' the label and returns False.
            If fileVersion.Major = 7 Then

                'Carica tutti i valori
                id = 0

                ' id is reset to 0 before each GetElement call, so every lookup is passed the same
                ' starting value.
                sValue = GetElement(id, "GradingType", ivXMLContent)
                If Not [Enum].TryParse(sValue, item.GradingType) Then GoTo invalid_entry

                id = 0
                sValue = GetElement(id, "Dimensions", ivXMLContent)
                If Not LWH.ParseXML(sValue, item.Dimensions) Then GoTo invalid_entry

                id = 0
                sValue = GetElement(id, "Increments", ivXMLContent)
                If Not LWH.ParseXML(sValue, item.Increments) Then GoTo invalid_entry

                id = 0
                sValue = GetElement(id, "SizeRange", ivXMLContent)
                If Not obj_GradingRange.ParseXML(sValue, item.SizeRange) Then GoTo invalid_entry

                id = 0
                sValue = GetElement(id, "SizeList", ivXMLContent)
                If Not obj_SizeList.ParseXML(sValue, item.SizeList) Then GoTo invalid_entry

                Return True

            End If

        Catch ex As Exception

        End Try

invalid_entry:

        item = Nothing
        Return False

    End Function

    ''' <summary>
    ''' Sets the defaults that every constructor relies on: Unset type, LWH.Unset for both dimension
    ''' members, and empty range and size list objects. Because of On Error Resume Next, any
    ''' assignment that throws is skipped and leaves that field Nothing.
    ''' </summary>
    Private Sub InitializeMe()

        On Error Resume Next
        Me._GradingType = eGradingType.Unset
        Me._Dimensions = LWH.Unset
        Me._SizeRange = New obj_GradingRange()
        Me._Increments = LWH.Unset
        Me._SizeList = New obj_SizeList()

    End Sub

    ''' <summary>
    ''' Shared by all instances and built on first use by DoubleTryParse.
    ''' </summary>
    Private Shared _NumericCulture As List(Of Globalization.CultureInfo)

    ''' <summary>
    ''' Parses the text under each culture in _NumericCulture and keeps the candidate with the
    ''' smallest whole part; on a tie the earlier culture wins. For example, if one culture reads
    ''' "1.234" as 1.234 and another reads it as 1234, the result is 1.234, since whole part 1 is
    ''' below 1234. Returns False for blank text or when no culture yields a usable value.
    ''' </summary>
    Private Shared Function DoubleTryParse(ByVal ivValue As String, ByRef iovResult As Double) As Boolean

        Try

            ' Double.MaxValue works as a "nothing found" marker; the final check relies on it.
            iovResult = Double.MaxValue

            If String.IsNullOrWhiteSpace(ivValue) Then GoTo invalid_entry

            If _NumericCulture Is Nothing Then
                _NumericCulture = New List(Of Globalization.CultureInfo)
                _NumericCulture.Add(Globalization.CultureInfo.InvariantCulture)
                _NumericCulture.Add(New Globalization.CultureInfo("pt-PT"))
            End If

            Dim parsedValue As Double
            Dim smallestWholePart As Integer

            smallestWholePart = Integer.MaxValue

            iovResult = Double.MaxValue

            For ctr = 0 To _NumericCulture.Count - 1
                Try
                    ' If a candidate's whole part is outside the Integer range, CInt below throws
                    ' into this inner Catch after iovResult has already been set, while the stored
                    ' smallest whole part stays unchanged.
                    Call torleRex.lib_Math.DoubleTryParse(ivValue, _NumericCulture(ctr), parsedValue)
                    If Not Double.IsNaN(parsedValue) Then
                        Dim wholePart As Double = Math.Truncate(parsedValue)
                        If smallestWholePart > wholePart Then
                            iovResult = parsedValue
                            smallestWholePart = CInt(wholePart)
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next

            ' Succeeds only if some culture replaced the marker with a value.
            Return iovResult < Double.MaxValue

        Catch ex As Exception

        End Try

invalid_entry:

        Return False

    End Function

End Class
