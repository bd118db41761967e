' Reads and writes application settings by name through My.Settings, choosing a conversion from
' the runtime type of each setting's current value. GetDefaultSetting rebuilds a value from the
' setting's default text, while GetSetting and SetSetting work on the live value and report
' failure through their return value instead of throwing. Values written by SetSetting stay in
' memory until Save is called.
Option Explicit On
Option Strict On

Imports System.Configuration
Imports System.Xml
Public Class lib_CommonSettings


#Region "Settings"

    ''' <summary>
    ''' Returns Nothing when the name is unknown, the type has no branch here (Integer included), or
    ''' conversion throws; the last two cases also call Debugger.Break.
    ''' </summary>
    Public Shared Function GetDefaultSetting(ByVal ivSettingName As String) As Object

        Try
            Dim lvRet As Object

            Dim lvSetting As System.Configuration.SettingsPropertyValue = _
                My.Settings.PropertyValues(ivSettingName)
            If lvSetting Is Nothing Then Exit Try

            If (TypeOf My.Settings(ivSettingName) Is String) Then

                lvRet = CStr(lvSetting.Property.DefaultValue)

            ElseIf (TypeOf My.Settings(ivSettingName) Is Point) Then

                ' Point defaults are text such as "10, 20", parsed with the invariant culture so
                ' the user's list separator does not matter.
                lvRet = CType(System.ComponentModel.TypeDescriptor.GetConverter(GetType(Point)).ConvertFromInvariantString(CStr(lvSetting.Property.DefaultValue)), Point)

            ElseIf (TypeOf My.Settings(ivSettingName) Is System.Collections.Specialized.StringCollection) Then

                'Parse XML document into a string collection
                Dim lvXMLDoc As New XmlDocument
                ' The default is XML whose root is ArrayOfString; each child element's inner text
                ' becomes one entry, so a root with no children gives an empty collection.
                lvXMLDoc.LoadXml(CStr(lvSetting.Property.DefaultValue))
                Dim lvColl As New Specialized.StringCollection
                Dim lvNode As XmlNode
                For Each lvNode In lvXMLDoc.SelectNodes("ArrayOfString")
                    For Each t As Xml.XmlNode In lvNode.ChildNodes()
                        lvColl.Add(t.InnerText)
                    Next
                Next
                lvRet = lvColl

            ElseIf (TypeOf My.Settings(ivSettingName) Is Byte) Then

                lvRet = CByte(lvSetting.Property.DefaultValue)

            Else

                System.Diagnostics.Debugger.Break()

            End If

            Return lvRet

        Catch ex As Exception
            System.Diagnostics.Debugger.Break()
            'Continue on error
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' On an unknown name, an unhandled type or a failed cast this returns the Boolean False rather
    ''' than Nothing, so callers must check the result's type.
    ''' </summary>
    Public Shared Function GetSetting(ByVal ivSettingName As String) As Object

        Try
            Dim lvRet As Object

            If My.Settings.PropertyValues(ivSettingName) Is Nothing Then Exit Try

            ' The branch follows the current value, so a setting whose value is Nothing matches no
            ' branch and reaches Else.
            If (TypeOf My.Settings(ivSettingName) Is String) Then

                lvRet = CStr(My.Settings(ivSettingName))

            ElseIf (TypeOf My.Settings(ivSettingName) Is Point) Then

                lvRet = CType(My.Settings(ivSettingName), Point)

            ElseIf (TypeOf My.Settings(ivSettingName) Is System.Collections.Specialized.StringCollection) Then

                lvRet = CType(My.Settings(ivSettingName), System.Collections.Specialized.StringCollection)

            ElseIf (TypeOf My.Settings(ivSettingName) Is Byte) Then

                lvRet = CByte(My.Settings(ivSettingName))

            ElseIf (TypeOf My.Settings(ivSettingName) Is Integer) Then

                lvRet = CInt(My.Settings(ivSettingName))

            Else

                System.Diagnostics.Debugger.Break()
                Exit Try

            End If

            Return lvRet

        Catch ex As Exception
            'Continue on error
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Converts ivValue to the current value's type before storing it. For example, an Integer
    ''' setting given "5" stores 5, while "abc" makes CInt throw and the method returns False.
    ''' </summary>
    Public Shared Function SetSetting(ByVal ivSettingName As String,
                                      ByVal ivValue As Object) As Boolean

        Try
            If My.Settings.PropertyValues(ivSettingName) Is Nothing Then Exit Try

            If (TypeOf My.Settings(ivSettingName) Is String) Then

                Dim lvValue As String = CStr(ivValue)
                My.Settings(ivSettingName) = lvValue

            ElseIf (TypeOf My.Settings(ivSettingName) Is Point) Then

                Dim lvValue As Point = CType(ivValue, Point)
                My.Settings(ivSettingName) = lvValue

            ElseIf (TypeOf My.Settings(ivSettingName) Is System.Collections.Specialized.StringCollection) Then

                Dim lvValue As System.Collections.Specialized.StringCollection = CType(ivValue, System.Collections.Specialized.StringCollection)

                My.Settings(ivSettingName) = lvValue

            ElseIf (TypeOf My.Settings(ivSettingName) Is Byte) Then

                Dim lvValue As Byte = CByte(ivValue)
                My.Settings(ivSettingName) = lvValue

            ElseIf (TypeOf My.Settings(ivSettingName) Is Integer) Then

                Dim lvValue As Integer = CInt(ivValue)
                My.Settings(ivSettingName) = lvValue

            Else

                System.Diagnostics.Debugger.Break()
                ' Types without a branch are stored as given, without conversion.
                My.Settings.PropertyValues(ivSettingName).PropertyValue = ivValue

            End If

            Return True

        Catch ex As Exception
            'Continue on error
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Writes the in-memory changes to the settings store; without this call, values set by
    ''' SetSetting are not persisted.
    ''' </summary>
    Public Shared Sub Save()

        My.Settings.Save()

    End Sub

#End Region

End Class
