' Holds licence data and where a licence lives, and turns licence data into a flat XML text and
' back. ToXML writes one element per field under a layout version; ParseXML reads that text into a
' new obj_LicenseProperties through the Friend setters, and IsValid decides whether the result is
' usable. Dates are kept in UTC both in memory and in the XML. obj_LicenseLocation pairs a
' location flag with an optional local file and a lowercased remote URI, and its constructors
' report failure by leaving the location Unset.
Option Explicit On
Option Strict On
Option Compare Binary

Imports System.IO

''' <summary>
''' Public code can read the licence's identity fields, but only this assembly can set them or reach
''' the control fields (volume, serial and dates).
''' </summary>
Public NotInheritable Class obj_LicenseProperties

   'Metadata
   Public Enum eLicenseType
      ''' <summary>
      ''' Unset is the zero value, so a fresh or failed instance carries it, and IsValid rejects it.
      ''' </summary>
      Unset = 0
      Evaluation = 1
      Not_For_Resale = 2
      Commercial = 3
   End Enum

   ''' <summary>
   ''' If initialisation fails, App is cleared so that IsValid reports the instance as unusable
   ''' rather than throwing here.
   ''' </summary>
   Public Sub New()
      Try
         Call InitializeMe()
      Catch ex As Exception
         _App = Nothing
      End Try
   End Sub

   ''' <summary>
   ''' A Nothing or invalid source throws into the local Catch, which leaves App empty; callers find
   ''' out only through IsValid on the new object.
   ''' </summary>
   Public Sub New(ByVal item As obj_LicenseProperties)
      Try
         If item Is Nothing OrElse item.IsValid = False Then
            Throw New ArgumentException("User-supplied LicenseProperty is NULL")
         End If

         Call InitializeMe()

         With item
            _App = .App
            _MajorVersion = .MajorVersion
            _Type = .Type
            _VolumeInfo = .VolumeInfo
            _SerialNumber = .SerialNumber
            _Company = .Company
            _ExpirationDate = .ExpirationDate
            _LastUsageDate = .LastUsageDate
            _SessionExpiration = .SessionExpiration
         End With
      Catch ex As Exception
         _App = Nothing
      End Try
   End Sub


   Private _App As String
   Public ReadOnly Property App As String
      Get
         Return _App
      End Get
   End Property
   ''' <summary>
   ''' Friend setters keep these fields read-only outside the assembly; ParseXML fills them through
   ''' these calls.
   ''' </summary>
   Friend Sub SetApp(ByVal ivAssemblyName As String)
      _App = ivAssemblyName
   End Sub


   Private _MajorVersion As Integer
   Public ReadOnly Property MajorVersion As Integer
      Get
         Return _MajorVersion
      End Get
   End Property
   Friend Sub SetMajorVersion(ByVal ivVersion As Integer)
      _MajorVersion = ivVersion
   End Sub

   Private _Type As eLicenseType
   Public ReadOnly Property Type As eLicenseType
      Get
         Return _Type
      End Get
   End Property
   Friend Sub SetType(ByVal ivType As eLicenseType)
      _Type = ivType
   End Sub

   Private _Company As String
   Public ReadOnly Property Company As String
      Get
         Return _Company
      End Get
   End Property
   Friend Sub SetCompany(ByVal ivCompany As String)
      _Company = ivCompany
   End Sub

   'Control
   Private _VolumeInfo As String
   ''' <summary>
   ''' IsValid requires a non-blank value here, so a parsed licence without this element is
   ''' rejected.
   ''' </summary>
   Friend Property VolumeInfo As String
      Get
         Return _VolumeInfo
      End Get
      Set(ByVal value As String)
         _VolumeInfo = value
      End Set
   End Property

   Private _SerialNumber As String
   Friend Property SerialNumber As String
      Get
         Return _SerialNumber
      End Get
      Set(ByVal value As String)
         _SerialNumber = value
      End Set
   End Property

   Private _LastUsageDate As Date
   Friend Property LastUsageDate As Date
      Get
         ' The setter already stored a UTC value, so converting again leaves it unchanged; the
         ' defaults from InitializeMe have no kind and are converted as local time.
         Dim ivInLocalTime As Date = _LastUsageDate
         Return ivInLocalTime.ToUniversalTime
      End Get
      Set(ByVal value As Date)
         _LastUsageDate = value.ToUniversalTime
      End Set
   End Property

   Private _ExpirationDate As Date
   Friend Property ExpirationDate As Date
      Get
         Dim ivInLocalTime As Date = _ExpirationDate
         Return ivInLocalTime.ToUniversalTime
      End Get
      Set(ByVal value As Date)
         _ExpirationDate = value.ToUniversalTime
      End Set
   End Property

   Private _SessionExpiration As Date
   Friend Property SessionExpiration As Date
      Get
         Dim ivInLocalTime As Date = _SessionExpiration
         Return ivInLocalTime.ToUniversalTime
      End Get
      Set(ByVal value As Date)
         _SessionExpiration = value.ToUniversalTime
      End Set
   End Property


   ''' <summary>
   ''' Each failed check throws into the Catch, which turns it into False. Company, SerialNumber and
   ''' the three dates are not checked, so an empty serial or a MinValue expiry still passes.
   ''' </summary>
   Friend Function IsValid() As Boolean
      Try
         If String.IsNullOrWhiteSpace(_App) Then Throw New FormatException
         If _MajorVersion < 0 Then Throw New FormatException
         If _Type = eLicenseType.Unset Then Throw New FormatException
         If String.IsNullOrWhiteSpace(_VolumeInfo) Then Throw New FormatException

         Return True
      Catch ex As Exception
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Builds the text by plain string joining, one element per line, with the class name as the
   ''' root element; any exception gives Nothing instead of partial text.
   ''' </summary>
   Friend Function ToXML() As String
      Try
         Dim ivReturn As String

         Dim ivName As String = Me.GetType.Name
         ivReturn = "<" & ivName & ">" & Environment.NewLine
         ' This writes the layout version 4 that ParseXML reads, not the licence's MajorVersion.
         Dim ivThis As String = "4.0"
         ivReturn &= "<Version>" & ivThis & "</Version>" & Environment.NewLine

         ivThis = NameOf(App)
         ivReturn &= "<" & ivThis & ">" & _App & "</" & ivThis & ">" & Environment.NewLine

         ivThis = NameOf(MajorVersion)
         ivReturn &= "<" & ivThis & ">" & _MajorVersion.ToString & "</" & ivThis & ">" & Environment.NewLine

         ivThis = NameOf(Type)
         ivReturn &= "<" & ivThis & ">" & _Type.ToString & "</" & ivThis & ">" & Environment.NewLine

         ivThis = NameOf(Company)
         ivReturn &= "<" & ivThis & ">" & _Company & "</" & ivThis & ">" & Environment.NewLine

         ivThis = NameOf(VolumeInfo)
         ivReturn &= "<" & ivThis & ">" & _VolumeInfo & "</" & ivThis & ">" & Environment.NewLine

         ivThis = NameOf(SerialNumber)
         ivReturn &= "<" & ivThis & ">" & _SerialNumber & "</" & ivThis & ">" & Environment.NewLine

         ivThis = NameOf(ExpirationDate)
         ' Dates are written through lib_Math.FormatDate in UTC, and ParseXML reads them back with
         ' lib_Math.DateTryParse.
         ivReturn &= "<" & ivThis & ">" & lib_Math.FormatDate(_ExpirationDate.ToUniversalTime) & "</" & ivThis & ">" & Environment.NewLine

         ivThis = NameOf(LastUsageDate)
         ivReturn &= "<" & ivThis & ">" & lib_Math.FormatDate(_LastUsageDate.ToUniversalTime) & "</" & ivThis & ">" & Environment.NewLine

         ivThis = NameOf(SessionExpiration)
         ivReturn &= "<" & ivThis & ">" & lib_Math.FormatDate(_SessionExpiration.ToUniversalTime) & "</" & ivThis & ">" & Environment.NewLine

         ivReturn &= "</" & ivName & ">"

         Return ivReturn
      Catch ex As Exception
         Return Nothing
      End Try
   End Function

   ''' <summary>
   ''' On success item is a new object and True is returned; on a missing or unparsable Version, a
   ''' major version other than 4, or any exception, item is set to Nothing and False is returned.
   ''' </summary>
   Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As obj_LicenseProperties) As Boolean
      Dim ivDummyItem As New obj_LicenseProperties
      Dim ivIndex As Integer
      Dim ivStr As String

      Try
         item = New obj_LicenseProperties

         ivIndex = 0
         ivStr = lib_XML.GetElement(ivIndex, "<Version>", ivXMLContent)
         Dim ivReadVersion As Version = Nothing

         ' Only the major part is checked, so "4.0" and "4.7" are read with the same layout, while
         ' "5.0" falls out of the Select and fails.
         If Version.TryParse(ivStr, ivReadVersion) Then
            Select Case ivReadVersion.Major
               Case 4
                  ivIndex = 0
                  ivStr = lib_XML.GetElement(ivIndex, NameOf(App), ivXMLContent)
                  item.SetApp(ivStr)

                  ivIndex = 0
                  ivStr = lib_XML.GetElement(ivIndex, NameOf(MajorVersion), ivXMLContent)
                  Dim ivDummy_MajorVersion As Integer
                  ' A field that does not parse is skipped and keeps its InitializeMe default,
                  ' here 0.
                  If Integer.TryParse(ivStr, ivDummy_MajorVersion) Then item.SetMajorVersion(ivDummy_MajorVersion)

                  ivIndex = 0
                  ivStr = lib_XML.GetElement(ivIndex, NameOf(Type), ivXMLContent)
                  Dim ivDummy_Type As eLicenseType
                  ' ToXML writes the enum name, so "Commercial" parses to 3; a numeric text such
                  ' as "2" is also accepted by Enum.TryParse.
                  If [Enum].TryParse(ivStr, ivDummy_Type) Then item.SetType(ivDummy_Type)

                  ivIndex = 0
                  ivStr = lib_XML.GetElement(ivIndex, NameOf(Company), ivXMLContent)
                  item.SetCompany(ivStr)

                  ivIndex = 0
                  ivStr = lib_XML.GetElement(ivIndex, NameOf(VolumeInfo), ivXMLContent)
                  item.VolumeInfo = ivStr

                  ivIndex = 0
                  ivStr = lib_XML.GetElement(ivIndex, NameOf(SerialNumber), ivXMLContent)
                  item.SerialNumber = ivStr

                  ivIndex = 0
                  ivStr = lib_XML.GetElement(ivIndex, NameOf(ExpirationDate), ivXMLContent)
                  Dim ivDummy_Date As Date
                  ' The setters convert each parsed date to UTC, so a value read with no kind is
                  ' treated as local time.
                  If lib_Math.DateTryParse(ivStr, ivDummy_Date) Then item.ExpirationDate = ivDummy_Date

                  ivIndex = 0
                  ivStr = lib_XML.GetElement(ivIndex, NameOf(LastUsageDate), ivXMLContent)
                  If lib_Math.DateTryParse(ivStr, ivDummy_Date) Then item.LastUsageDate = ivDummy_Date

                  ivIndex = 0
                  ivStr = lib_XML.GetElement(ivIndex, NameOf(SessionExpiration), ivXMLContent)
                  If lib_Math.DateTryParse(ivStr, ivDummy_Date) Then item.SessionExpiration = ivDummy_Date

                  ' True means the layout was read, not that the licence is complete; callers
                  ' still need IsValid, e.g. when Type was missing and stayed Unset.
                  Return True
            End Select
         End If
      Catch ex As Exception
      End Try

      item = Nothing
      Return False
   End Function

   ''' <summary>
   ''' Returns the position of the first entry whose trimmed text starts with ivTextToFind, or -1
   ''' for a Nothing or empty array, no match, or any exception such as a Nothing entry.
   ''' </summary>
   Private Shared Function IndexOf(ByRef ivLicenseData() As String, ByVal ivTextToFind As String) As Integer
      Dim i As Integer

      Try
         If ivLicenseData Is Nothing OrElse ivLicenseData.Length = 0 Then
            Return -1
         End If

         For i = 0 To ivLicenseData.Length - 1
            ' The trim is written back into the caller's array, so entries up to and including the
            ' match come back trimmed and later ones are left as they were.
            ivLicenseData(i) = ivLicenseData(i).Trim
            If ivLicenseData(i).StartsWith(ivTextToFind) Then
               Return i
            End If
         Next i

         Return -1
      Catch ex As Exception
         Return -1
      End Try
   End Function

   ''' <summary>
   ''' Puts every field into its empty state: Unset type, version 0, Nothing strings and
   ''' Date.MinValue for the dates.
   ''' </summary>
   Private Sub InitializeMe()
      On Error Resume Next

      _App = Nothing
      _MajorVersion = 0
      _Type = eLicenseType.Unset

      _VolumeInfo = Nothing
      _SerialNumber = Nothing

      _Company = Nothing

      _ExpirationDate = Date.MinValue
      _LastUsageDate = Date.MinValue
      _SessionExpiration = Date.MinValue
   End Sub
End Class
''' <summary>
''' Describes one licence location as a flag plus the path that location needs, a FileInfo for the
''' drive cases and a Uri for the remote cases.
''' </summary>
Public NotInheritable Class obj_LicenseLocation

   '------------------------------------------------------------------------------------------------------------
   ' Available
   '------------------------------------------------------------------------------------------------------------
   <FlagsAttribute()> Public Enum eLicenseLocation
      ''' <summary>
      ''' Unset is 1, not 0, so a location of 0 is a different value from Unset.
      ''' </summary>
      Unset = 1
      Settings = 2
      RemovableDrive = 4
      LocalDrive = 8
      Remote4RemovableDrive = 16
      Remote4LocalDrive = 32
   End Enum
   ''' <summary>
   ''' Local is 2 + 4 + 8 = 14, Remote is 16 + 32 = 48, and All is 62; none of them includes Unset.
   ''' </summary>
   Public Const Local As eLicenseLocation = eLicenseLocation.Settings Or eLicenseLocation.RemovableDrive Or eLicenseLocation.LocalDrive
   Public Const Remote As eLicenseLocation = eLicenseLocation.Remote4RemovableDrive Or eLicenseLocation.Remote4LocalDrive
   Public Const All As eLicenseLocation = eLicenseLocation.Settings Or eLicenseLocation.RemovableDrive Or eLicenseLocation.LocalDrive Or eLicenseLocation.Remote4RemovableDrive Or eLicenseLocation.Remote4LocalDrive


   '------------------------------------------------------------------------------------------------------------
   ' Properties
   '------------------------------------------------------------------------------------------------------------
   Friend Sub New()
      Try
         Call InitializeMe()
      Catch ex As Exception
         _Location = eLicenseLocation.Unset
      End Try
   End Sub
   ''' <summary>
   ''' LocalPath is copied as the same FileInfo reference, while RemotePath is rebuilt as a new
   ''' lowercased Uri.
   ''' </summary>
   Friend Sub New(ByVal item As obj_LicenseLocation)
      Try
         If item Is Nothing OrElse item.IsValid = False Then
            Throw New ArgumentException("User-supplied LicenseLocation is NULL")
         End If

         Call InitializeMe()
         With item
            _Location = .Location
            If .LocalPath IsNot Nothing Then _LocalPath = .LocalPath
            If .RemotePath IsNot Nothing Then _RemotePath = New Uri(.RemotePath.AbsoluteUri.ToLower)
         End With
      Catch ex As Exception
         _Location = eLicenseLocation.Unset
      End Try
   End Sub
   Friend Sub New(ByVal ivLocation As eLicenseLocation, ByVal ivPath As FileInfo, ByVal ivRemotePath As Uri)
      Try
         Call InitializeMe()
         _Location = ivLocation
         ' A new FileInfo is made from the full name, so later changes to the caller's object are
         ' not shared.
         If ivPath IsNot Nothing Then _LocalPath = New FileInfo(ivPath.FullName)
         If ivRemotePath IsNot Nothing Then _RemotePath = New Uri(ivRemotePath.AbsoluteUri.ToLower)
      Catch ex As Exception
         _Location = eLicenseLocation.Unset
      End Try
   End Sub


   'Metadata
   Private _Location As eLicenseLocation
   Friend Property Location As eLicenseLocation
      Get
         Return _Location
      End Get
      Set(ByVal value As eLicenseLocation)
         _Location = value
      End Set
   End Property

   Private _LocalPath As FileInfo
   Friend Property LocalPath As FileInfo
      Get
         Return _LocalPath
      End Get
      Set(ByVal value As FileInfo)
         _LocalPath = value
      End Set
   End Property

   Private _RemotePath As Uri
   Friend Property RemotePath As Uri
      Get
         Return _RemotePath
      End Get
      Set(ByVal value As Uri)
         ' The value must be an absolute Uri and not Nothing, because its AbsoluteUri is read
         ' before the lowercased copy is stored.
         _RemotePath = New Uri(value.AbsoluteUri.ToLower)
      End Set
   End Property


   ''' <summary>
   ''' Checks use equality, not flag tests. LocalDrive (8) with no LocalPath gives False, but a
   ''' combined value such as Local (14), or 0, matches no branch and gives True without any path
   ''' check.
   ''' </summary>
   Friend Function IsValid() As Boolean
      Try
         If _Location = eLicenseLocation.Unset Then Throw New ArgumentException("Location is not set")
         If _Location = eLicenseLocation.Settings Then Return True
         If _Location = eLicenseLocation.RemovableDrive Or _Location = eLicenseLocation.LocalDrive Then
            If _LocalPath Is Nothing Then Throw New ArgumentException("Local path is not set")
         End If
         If _Location = eLicenseLocation.Remote4RemovableDrive Or _Location = eLicenseLocation.Remote4LocalDrive Then
            If _RemotePath Is Nothing Then Throw New ArgumentException("Remote path is not set")
         End If

         Return True
      Catch ex As Exception
         Return False
      End Try
   End Function


   ''' <summary>
   ''' Leaves the object in the state that IsValid rejects, since Location becomes Unset.
   ''' </summary>
   Private Sub InitializeMe()
      On Error Resume Next

      _Location = eLicenseLocation.Unset
      _LocalPath = Nothing
      _RemotePath = Nothing
   End Sub

End Class
