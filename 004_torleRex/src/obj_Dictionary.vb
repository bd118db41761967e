Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Environment
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Loads a translation table from dictionary.csv or dictionary.tsv and maps English text to one
''' chosen language column and back. After any failure the object is left in its empty English
''' state, where every lookup returns its input unchanged.
''' </summary>
Public NotInheritable Class obj_Dictionary
    Implements IDisposable

#Region "Structure to handle dictionaries"

    Private _disposed As Boolean = False

    ''' <summary>
    ''' unused but instantiated to avoid warnings about empty destructor
    ''' </summary>
    ''' <remarks></remarks>
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

    ''' <summary>
    ''' Parameterless constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Any failure is swallowed, and the object stays in its reset state.
        Try
            InitializeMe()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Initializes the dictionary with the given language
    ''' </summary>
    ''' <param name="ivLanguageLCID">Language to initialize the dictionary with</param>
    Public Sub New(ivLanguageLCID As Integer, ivSearchPath As String)
        Try
            InitializeMe()
            ' The search path must be set before SetActiveLanguage, because the file path is
            ' built from it.
            _SearchPath = ivSearchPath
            ' Assigned after the call returns. A failing SetActiveLanguage resets the object
            ' first, which clears _InitializationError, and only then returns the message.
            _InitializationError = SetActiveLanguage(ivLanguageLCID)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the placeholder handle is released. _disposed makes repeated calls do nothing.
    ''' </summary>
    Protected Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me._handle.Dispose()
            End If

            Me._disposed = True
        End If
    End Sub

    ''' <summary>
    ''' The supported LCID as a List of Integers, the first one is always 1033
    ''' </summary>
    ''' <remarks></remarks>
    Private _AvailableLCIDs As List(Of Integer)
    Public ReadOnly Property AvailableLCIDs As List(Of Integer)
        Get
            Return _AvailableLCIDs
        End Get
    End Property

    ''' <summary>
    ''' The current LCID
    ''' </summary>
    ''' <remarks></remarks>
    Private _ActiveLCID As Integer
    Public ReadOnly Property ActiveLCID As Integer
        Get
            Return Me._ActiveLCID
        End Get
    End Property

    ''' <summary>
    ''' The current index of the LCID
    ''' </summary>
    ''' <remarks></remarks>
    Private _ActiveLCIDIndex As Integer

    Public ReadOnly Property ActiveLCIDIndex As Integer
        Get
            Return _ActiveLCIDIndex
        End Get
    End Property

    ''' <summary>
    ''' The dictionary English column
    ''' </summary>
    ''' <remarks></remarks>
    Private _Dictionary_EN As List(Of String)
    Public ReadOnly Property Dictionary_EN As List(Of String)
        Get
            Return Me._Dictionary_EN
        End Get
    End Property

    ''' <summary>
    ''' The dictionary with the column with the current LCID
    ''' </summary>
    ''' <remarks></remarks>
    Private _Dictionary_Local As List(Of String)
    Public ReadOnly Property Dictionary_Local As List(Of String)
        Get
            Return Me._Dictionary_Local
        End Get
    End Property

    ''' <summary>
    ''' The dictionary initialization error as a string
    ''' </summary>
    ''' <remarks></remarks>
    Private _InitializationError As String
    Public ReadOnly Property InitializationError As String
        Get
            Return Me._InitializationError
        End Get
    End Property

    ''' <summary>
    ''' Always returns True, so a caller checking it never rejects a non-null dictionary.
    ''' </summary>
    Friend Function IsValid() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The values seperation character for this dictionary
    ''' </summary>
    ''' <remarks></remarks>
    Private _ColumnSeparator As String

    ''' <summary>
    ''' path where to search for the dictionary file
    ''' </summary>
    ''' <remarks></remarks>
    Private _SearchPath As String

    ''' <summary>
    ''' Sets the current active language
    ''' </summary>
    ''' <param name="ivLanguageLCID">LCID of the language to use</param>
    ''' <returns>Error if any otherwise nothing</returns>
    ''' <remarks></remarks>
    Public Function SetActiveLanguage(ivLanguageLCID As Integer) As String
        Dim ResultError As String = Nothing

        Try
            Dim myLanguage As CultureInfo
            Dim myFileInfo As FileInfo
            Dim I As Integer
            Dim StreamReader As StreamReader
            Dim FileContent As String
            Dim Lines() As String
            Dim LineContent() As String
            Dim LanguageHeader As Integer = -1
            ' The .csv file takes precedence. The .tsv file is only tried when no .csv exists.
            myFileInfo = New FileInfo(_SearchPath & "\dictionary.csv")
            If Not myFileInfo.Exists Then
                myFileInfo = New FileInfo(_SearchPath & "\dictionary.tsv")
            End If

            If myFileInfo.Exists Then
                'read the columns format ; , Tab...
                If myFileInfo.Extension = ".csv" Then
                    _ColumnSeparator = Convert.ToString(";"c)
                ElseIf myFileInfo.Extension = ".tsv" Then
                    _ColumnSeparator = Convert.ToString(ChrW(9))
                End If
                ''read the content
                StreamReader = New StreamReader(myFileInfo.FullName, Encoding.Unicode)
                ' The reader was opened as UTF-16 little-endian. A byte order mark in the file
                ' overrides that.
                FileContent = StreamReader.ReadToEnd
                StreamReader.Dispose()
                ''split te content by lines
                Lines = FileContent.Split(New Char() {ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                ' The split above accepts carriage return, line feed or both as line endings,
                ' and drops the empty pieces between them. Fewer than two lines leaves no room
                ' for a header and an entry.
                If Lines Is Nothing OrElse Lines.Length < 2 Then
                    Throw New Exception("Dictionary file invalid header.")
                End If
                ''convert all &xxxx; to their real char
                For I = 0 To Lines.Length - 1
                    Lines(I) = lib_Web.HTMLNumberToSymbol(Lines(I).Trim)
                Next
                ''look for the columns indexes for the defined languages
                _AvailableLCIDs = New List(Of Integer)
                LineContent = Nothing
                For I = 0 To Lines.Length - 1
                    ' Lines starting with // or ' are comments. The first other line is taken
                    ' as the header, so a line of spaces before the header ends in the invalid
                    ' header error.
                    If Not (Lines(I).StartsWith("//") Or Lines(I).StartsWith("'")) Then
                        'split the content and look for the column header that's OK
                        LineContent = Lines(I).Split(Char.Parse(_ColumnSeparator))
                        If LineContent Is Nothing OrElse LineContent.Length <= 0 Then Exit For
                        For J As Integer = 0 To LineContent.Length - 1
                            LineContent(J) = LineContent(J).Trim()
                            If LineContent(J).Length > 0 Then
                                ' A header cell is either a numeric LCID such as 1033 or a
                                ' culture name such as "fr-FR". An unknown one throws and
                                ' fails the whole load.
                                If lib_Math.IsInteger(LineContent(J)) Then
                                    myLanguage = New CultureInfo(CInt(LineContent(J)))
                                Else
                                    myLanguage = New CultureInfo(LineContent(J))
                                End If

                                _AvailableLCIDs.Add(myLanguage.LCID)

                            End If
                        Next
                        LanguageHeader = I
                        Exit For
                    End If
                Next
                ''check values of LCIDs and dictionary
                If _AvailableLCIDs.Count = 0 Then Throw New Exception("Dictionary file invalid header.")
                ' Column 0 must be English (1033), because each entry's English text is read
                ' from column 0.
                If _AvailableLCIDs(0) <> 1033 Then Throw New Exception("Dictionary file invalid header.")
                ' The position in _AvailableLCIDs is used directly as the column index in
                ' every data row.
                If _AvailableLCIDs.IndexOf(ivLanguageLCID) >= 0 Then
                    _ActiveLCIDIndex = _AvailableLCIDs.IndexOf(ivLanguageLCID)
                    _ActiveLCID = ivLanguageLCID
                Else
                    myLanguage = New CultureInfo(ivLanguageLCID)
                    ' The message names the language through CultureInfo. An LCID the system
                    ' does not know throws there instead, and that message is returned.
                    Throw New Exception("Dictionary for " & myLanguage.EnglishName & " not found.")
                End If
                ''populate the dictionaries for both english and the language
                _Dictionary_EN = New List(Of String)
                _Dictionary_Local = New List(Of String)
                ' Starts after the header, so comment lines above it are never read as
                ' entries.
                For I = LanguageHeader + 1 To Lines.Length - 1
                    If Not String.IsNullOrWhiteSpace(Lines(I)) AndAlso
                       (Not (Lines(I).StartsWith("//") Or Lines(I).StartsWith("'"))) Then

                        LineContent = Lines(I).Split(Char.Parse(_ColumnSeparator))
                        ' Rows too short for the active column, or with an empty English or
                        ' translated cell, are skipped. This keeps the two lists aligned index
                        ' for index.
                        If Not LineContent Is Nothing AndAlso
                           LineContent.Length - 1 >= _ActiveLCIDIndex AndAlso
                           (LineContent(0).Length > 0 And LineContent(_ActiveLCIDIndex).Length > 0) Then
                            _Dictionary_EN.Add(LineContent(0))
                            _Dictionary_Local.Add(LineContent(_ActiveLCIDIndex))
                        End If
                    End If
                Next
            Else
                Throw New Exception("Dictionary file not found.")
            End If
            ' Success returns here, so the reset below runs only after an error. A failed call
            ' therefore discards any language loaded earlier.
            Return Nothing
        Catch ex As Exception
            ResultError = ex.Message
        End Try
        InitializeMe()
        Return ResultError
    End Function

    ''' <summary>
    ''' Sets the current language by the language ISO code
    ''' </summary>
    ''' <param name="ivLanguageISO">ISO code of the language to use</param>
    ''' <returns>Error if any otherwise nothing</returns>
    ''' <remarks></remarks>
    Public Function SetActiveLanguage(ivLanguageISO As String) As String
        Dim ResultError As String = Nothing
        Try
            ' An unknown name throws and ends in the same reset as a failed load.
            Dim myLanguage As CultureInfo = New CultureInfo(ivLanguageISO)

            Return SetActiveLanguage(myLanguage.LCID)
        Catch ex As Exception
            ResultError = ex.Message
        End Try
        InitializeMe()
        Return ResultError
    End Function

    ''' <summary>
    ''' Returns the passed string translated into the current language
    ''' </summary>
    ''' <param name="ivEnglishString">String value to translate</param>
    ''' <returns>String translated</returns>
    ''' <remarks>Case insensitive</remarks>
    Public Function [Get](ivEnglishString As String) As String
        Dim Result As String = ivEnglishString
        Try
            If _Dictionary_EN Is Nothing Then Return Result
            If _Dictionary_Local Is Nothing Then Return Result
            ' At index 0 the active language is English, and the input is returned as given.
            If _ActiveLCIDIndex <> 0 Then
                ' The match is case-insensitive and the first matching row wins. A null input
                ' throws, is caught, and Nothing is returned.
                Dim EN As String = ivEnglishString.ToLower
                For I = 0 To _Dictionary_EN.Count - 1
                    If _Dictionary_EN(I).ToLower = EN Then
                        Result = _Dictionary_Local(I)
                        Exit For
                    End If
                Next
            End If
            Return Result
        Catch ex As Exception
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns an array of strings translated into the current language
    ''' </summary>
    ''' <param name="ivEnglishString">Array of string to translate</param>
    ''' <returns>Translated array of string</returns>
    ''' <remarks></remarks>
    Public Function [Get](ivEnglishString() As String) As String()
        Try
            ' A null array throws here and Nothing is returned. Each element is translated on
            ' its own, and untranslated ones pass through.
            Dim Result(ivEnglishString.Length - 1) As String
            For I As Integer = 0 To Result.Length - 1
                Result(I) = [Get](ivEnglishString(I))
            Next
            Return Result
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the passed string translated into English
    ''' </summary>
    ''' <param name="ivLocalString">String value to translate</param>
    ''' <returns>String translated</returns>
    ''' <remarks>Case insensitive</remarks>
    Public Function ToEnglish(ivLocalString As String) As String
        Dim Result As String = ivLocalString
        Try
            If _Dictionary_EN Is Nothing Then Return Result
            If _Dictionary_Local Is Nothing Then Return Result
            ' Same rules as Get, but searching the translated column: the first
            ' case-insensitive match wins, and no match returns the input.
            If _ActiveLCIDIndex <> 0 Then
                Dim EN As String = ivLocalString.ToLower
                For I = 0 To _Dictionary_Local.Count - 1
                    If _Dictionary_Local(I).ToLower = EN Then
                        Result = _Dictionary_EN(I)
                        Exit For
                    End If
                Next
            End If
            Return Result
        Catch ex As Exception
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns the ISO code for the active LCID
    ''' </summary>
    ''' <returns>Returns the ISO code for the active LCID</returns>
    ''' <remarks>Two letters code</remarks>
    Public Function ActiveISO() As String
        Try
            ' For example, 1033 gives "en". An LCID that CultureInfo rejects returns Nothing.
            Return New CultureInfo(Me._ActiveLCID).TwoLetterISOLanguageName
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Get the native language output of an LCID
    ''' </summary>
    ''' <param name="ivLCID">LCID to convert</param>
    ''' <returns>String as the native name of the language</returns>
    ''' <remarks>Can be called without having to initialize an object of this class</remarks>
    Public Shared Function LCIDToString(ivLCID As Integer) As String
        Try
            ' Gives the language's name in that language itself. An LCID that CultureInfo
            ' rejects returns Nothing.
            Return New CultureInfo(ivLCID).NativeName
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the LCID corresponding to the culture name of a language, such as pt-BR
    ''' </summary>
    ''' <param name="ivName">String - The name of the language to convert</param>
    ''' <returns>LCID of the language</returns>
    ''' <remarks></remarks>
    Public Shared Function StringToLCID(ivName As String) As Integer
        Try
            Return New CultureInfo(ivName).LCID
        Catch ex As Exception
        End Try
        ' Nothing converts to 0 for an Integer, so 0 signals failure.
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the object to a default empty state
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeMe()
        ' State after reset: English (1033) at index 0 and no lists loaded, so Get and
        ' ToEnglish return their input unchanged.
        On Error Resume Next
        Me._AvailableLCIDs = Nothing
        Me._ActiveLCID = 1033
        Me._ActiveLCIDIndex = 0
        Me._Dictionary_EN = Nothing
        Me._Dictionary_Local = Nothing
        Me._InitializationError = Nothing
    End Sub

#End Region

End Class
