#Region ". imports "

Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.Environment

Imports Rhino
Imports Rhino.Collections
Imports Rhino.Display
Imports Rhino.DocObjects
Imports Rhino.DocObjects.Custom
Imports Rhino.DocObjects.Tables
Imports Rhino.FileIO
Imports Rhino.Geometry
Imports Rhino.Input
Imports Rhino.Input.Custom
Imports Rhino.PlugIns
Imports Rhino.Registry
Imports Rhino.Runtime

Imports torleRex

#End Region

Public NotInheritable Class obj_GradingRange
	Implements IDisposable

	Private _disposed As Boolean = False

	' Instantiate a SafeHandle instance.
	' Microsoft.Win32.SafeHandles.SafeFileHandle defines a "safe" wrapper of unmanaged resources, a file in this case
	' Dispose() Pattern is used in case the finalize is never executed
	Private _handle As New SafeFileHandle(IntPtr.Zero, True)


#Region ". CTor / DTor "

	Public Sub New()
		Try
			InitializeMe()
		Catch ex As Exception
			GoTo ErrorHandler
		End Try

		Exit Sub
ErrorHandler:
		' If initialisation throws, Reference is set to NaN so that IsValid reports the object
		' as invalid.
		_Reference = Double.NaN
	End Sub

	Public Sub New(item As obj_GradingRange)
		Try
			InitializeMe()
			' When item is Nothing, the defaults from InitializeMe are kept.
			If item IsNot Nothing Then
				_Reference = item.Reference

				_Start = item.Start
				_End = item.End
				_Step = item.Step

			End If

		Catch ex As Exception
			GoTo ErrorHandler
		End Try

		Exit Sub
ErrorHandler:
		_Reference = Double.NaN
	End Sub

	Public Sub New(ivReference As Double, ivStart As Double, ivEnd As Double, ivStep As Double)
		Try
			InitializeMe()

			_Reference = ivReference

			_Start = ivStart
			_End = ivEnd
			_Step = ivStep

		Catch ex As Exception
			GoTo ErrorHandler
		End Try

		Exit Sub
ErrorHandler:
		_Reference = Double.NaN
	End Sub

#End Region

#Region ". STD "


	Public Overrides Function ToString() As String
		' Uses a resolution of 12 decimals. The output is the compact form that TryParse reads
		' back.
		Return Me.ToString(cDefaultDecimalResolution)
	End Function

	Public Overloads Function ToString(ivDecimalResolution As Integer) As String
		Try
			ToString = lib_Math.FormatNumber(_Reference, ivDecimalResolution) & "'"

			ToString &= lib_Math.FormatNumber(_Start, ivDecimalResolution) & "'"
			ToString &= lib_Math.FormatNumber(_End, ivDecimalResolution) & "'"

			ToString &= lib_Math.FormatNumber(_Step, ivDecimalResolution)


		Catch ex As Exception
			GoTo ErrorHandler
		End Try

		Exit Function
ErrorHandler:
		' On failure, the result is vbNullString and not a partial string.
		ToString = vbNullString
	End Function

	Public Overrides Function Equals(obj As Object) As Boolean
		Try
			If obj Is Nothing Then GoTo ErrorHandler
			If TypeOf (obj) IsNot obj_GradingRange Then GoTo ErrorHandler
			Dim CTO As obj_GradingRange = DirectCast(obj, obj_GradingRange)

			' Doubles are compared with =, so a NaN in any field makes the ranges unequal,
			' even when an object is compared with itself.
			If (_Reference = CTO.Reference And
				_Start = CTO.Start And
				_End = CTO.End And
				_Step = CTO.Step) Then

				Return True

			End If

		Catch ex As Exception

		End Try
ErrorHandler:
		Return False
	End Function

	' Implement IDisposable.
	' Dispose() Pattern is used in case the finalize is never executed
	' Do not make this method Overridable.
	' A derived class should not be able to override this method.
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	' Dispose(disposeManagedResources As Boolean) is where the bulk of the cleanup code is implemented
	Protected Sub Dispose(disposing As Boolean)
		' Repeated calls to Dispose do nothing after the first one.
		If Me._disposed Then Exit Sub

		If disposing Then
			' dispose-only, i.e. non-finalizable logic
			Me._handle.Dispose()
		End If

		' Mark as disposed
		Me._disposed = True
	End Sub

#End Region

#Region ". Properties "

	Private _Reference As Double
	Public Property Reference As Double
		Get
			Return _Reference
		End Get
		Set(value As Double)
			_Reference = value
		End Set
	End Property

	Private _Start As Double
	Public Property Start As Double
		Get
			Return _Start
		End Get
		Set(value As Double)
			_Start = value
		End Set
	End Property

	Private _End As Double
	Public Property [End] As Double
		Get
			Return _End
		End Get
		Set(value As Double)
			_End = value
		End Set
	End Property

	Private _Step As Double
	Public Property [Step] As Double
		Get
			Return _Step
		End Get
		Set(value As Double)
			_Step = value
		End Set
	End Property

	''' <summary>
	''' Attempts to validate the data
	''' </summary>
	''' <returns></returns>
	Public Function IsValid() As Boolean
		Try
			' 1. Check for unassigned data
			If Double.IsNaN(_Reference) Then GoTo ErrorHandler
			If Double.IsNaN(_Start) Then GoTo ErrorHandler
			If Double.IsNaN(_End) Then GoTo ErrorHandler
			If Double.IsNaN(_Step) Then GoTo ErrorHandler

			' Check for incorrect data
			If _Reference <= 0 Then GoTo ErrorHandler
			' Zero and negative values fail, so a range that has been reset to zero is
			' invalid.
			If _Start <= 0 Then GoTo ErrorHandler
			If _End <= 0 Then GoTo ErrorHandler
			If _Step <= 0 Then GoTo ErrorHandler

			' Start equal to End still passes. Step is not checked against the width of the
			' range. With the defaults, 36 to 42 with step 1 is valid, while 42 to 36 is
			' rejected.
			If _Start > _End Then GoTo ErrorHandler

			' All Tests passed
			IsValid = True

		Catch ex As Exception
			GoTo ErrorHandler
		End Try

		Exit Function
ErrorHandler:
		IsValid = False
	End Function

	''' <summary>
	''' Return the XML string representing this object
	''' </summary>
	''' <param name="ivDecimalResolution"></param>
	''' <returns></returns>
	Public Function ToXML(ivDecimalResolution As Integer) As String
		Try
			Dim xmlText As String
			Dim ivTypeName As String = Me.GetType.Name
			xmlText = "<" & ivTypeName & ">" & NewLine

			Dim ivVariableName As String
			' Ajoute la version de l'application dans le XML
			ivVariableName = "Version"
			' The version written here comes from the running application. ParseXML reads only
			' files whose major version is 7.
			xmlText &= "<" & ivVariableName & ">" & My.Application.Info.Version.ToString & "</" & ivVariableName & ">" & NewLine


			ivVariableName = "Reference"
			xmlText &= "<" & ivVariableName & ">" & lib_Math.FormatNumber(_Reference, ivDecimalResolution) & "</" & ivVariableName & ">" & NewLine

			ivVariableName = "Start"
			xmlText &= "<" & ivVariableName & ">" & lib_Math.FormatNumber(_Start, ivDecimalResolution) & "</" & ivVariableName & ">" & NewLine
			ivVariableName = "End"
			xmlText &= "<" & ivVariableName & ">" & lib_Math.FormatNumber(_End, ivDecimalResolution) & "</" & ivVariableName & ">" & NewLine
			ivVariableName = "Step"
			xmlText &= "<" & ivVariableName & ">" & lib_Math.FormatNumber(_Step, ivDecimalResolution) & "</" & ivVariableName & ">" & NewLine

			' Add the final closing signature
			xmlText &= "</" & ivTypeName & ">"

			Return xmlText

		Catch ex As Exception
			GoTo ErrorHandler
		End Try
ErrorHandler:
		' Returns Nothing instead of a partial XML string when building fails.
		Return Nothing
	End Function

	''' <summary>
	''' Parses the string ivString to create a new obj_GradingRange
	''' </summary>
	''' <param name="ivString"></param>
	''' <returns></returns>
	Public Shared Function TryParse(ivString As String, ByRef item As obj_GradingRange) As Boolean
		Try
			' Check for no content
			If String.IsNullOrWhiteSpace(ivString) Then GoTo ErrorHandler

			' Instantiate item
			item = New obj_GradingRange

			' Divide into elements
			Dim strList() As String = ivString.Split(Char.Parse("'"))
			If strList Is Nothing Then GoTo ErrorHandler
			' The text must hold exactly four apostrophe-separated fields, in the same order
			' ToString writes them: Reference, Start, End, Step. For example, "37'36'42"
			' splits into three parts and is rejected.
			If Not strList.Length = 4 Then GoTo ErrorHandler

			If Not lib_Math.DoubleTryParse(strList(0), item.Reference) Then GoTo ErrorHandler

			If Not lib_Math.doubleTryParse(strList(1), item.Start) Then GoTo ErrorHandler
			If Not lib_Math.doubleTryParse(strList(2), item.End) Then GoTo ErrorHandler
			If Not lib_Math.doubleTryParse(strList(3), item.Step) Then GoTo ErrorHandler

			' SUCCESS
			Return True


		Catch ex As Exception
			GoTo ErrorHandler
		End Try

' On any failure, item is set to Nothing, so callers never get a half-filled range.
ErrorHandler:
		item = Nothing
		Return False
	End Function

	''' <summary>
	''' Parses the string ivXMLContent to create a new obj_GradingRange
	''' </summary>
	''' <param name="ivXMLContent">String containing the serialized object</param>
	''' <returns></returns>
	Public Shared Function ParseXML(ivXMLContent As String, ByRef item As obj_GradingRange) As Boolean
		Try
			' Create a dummy instance
			Dim ioDummy As New obj_GradingRange

			' Create the new object by default
			item = New obj_GradingRange

			' 1. Proceed to parsing
			Dim outStr As String
			Dim ivRunningIdx As Integer

			ivRunningIdx = 0
			Dim ivVariableName As String
			ivVariableName = "Version"
			outStr = lib_XML.GetElement(ivRunningIdx, ivVariableName, ivXMLContent)

			' Check that the version can be parsed
			Dim vVersion As Version = Nothing
			If Not Version.TryParse(outStr, vVersion) Then GoTo ErrorHandler

			' Check for major version 
			If Not vVersion.Major = 7 Then
				' We are dealing with another version, not the one we are looking for
			Else
				' Continue parsing

				'------------------- NO CONTENT DEPENDENCY

				ivRunningIdx = 0
				Dim ivElement = "Reference"
				outStr = lib_XML.GetElement(ivRunningIdx, ivElement, ivXMLContent)
				If Not lib_Math.DoubleTryParse(outStr, item.Reference) Then GoTo ErrorHandler


				' The index is set back to 0 before each GetElement call, so no lookup starts
				' from where an earlier one left off.
				ivRunningIdx = 0
				ivElement = "Start"
				outStr = lib_XML.GetElement(ivRunningIdx, ivElement, ivXMLContent)
				If Not lib_Math.DoubleTryParse(outStr, item.Start) Then GoTo ErrorHandler

				ivRunningIdx = 0
				ivElement = "End"
				outStr = lib_XML.GetElement(ivRunningIdx, ivElement, ivXMLContent)
				If Not lib_Math.doubleTryParse(outStr, item.End) Then GoTo ErrorHandler

				ivRunningIdx = 0
				ivElement = "Step"
				outStr = lib_XML.GetElement(ivRunningIdx, ivElement, ivXMLContent)
				If Not lib_Math.doubleTryParse(outStr, item.Step) Then GoTo ErrorHandler

				'-----------------------

				' SUCCESS
				Return True
			End If

		Catch ex As Exception
			GoTo ErrorHandler
		End Try

ErrorHandler:
		item = Nothing
		Return False
	End Function

	''' <summary>
	''' Initializes the default value
	''' </summary>
	Private Sub InitializeMe()
		On Error Resume Next

		' The default reference of 37 lies inside the range 36 to 42 with step 1, and this
		' default passes IsValid.
		_Reference = 37
		_Start = 36
		_End = 42
		_Step = 1

	End Sub


#End Region

End Class
