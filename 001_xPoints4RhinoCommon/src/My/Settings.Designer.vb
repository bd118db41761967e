Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Columns")>  _
        Public Property cp_IOPoints_Format() As String
            Get
                Return CType(Me("cp_IOPoints_Format"),String)
            End Get
            Set
                Me("cp_IOPoints_Format") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property cp_IOPoints_HeaderEnd() As String
            Get
                Return CType(Me("cp_IOPoints_HeaderEnd"),String)
            End Get
            Set
                Me("cp_IOPoints_HeaderEnd") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property cp_IOPoints_GeometryBreak() As String
            Get
                Return CType(Me("cp_IOPoints_GeometryBreak"),String)
            End Get
            Set
                Me("cp_IOPoints_GeometryBreak") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""></ArrayOfString>")>  _
        Public Property cp_IOPoints_LinesToIgnore() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("cp_IOPoints_LinesToIgnore"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("cp_IOPoints_LinesToIgnore") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property cp_IOPoints_DelimiterStart() As String
            Get
                Return CType(Me("cp_IOPoints_DelimiterStart"),String)
            End Get
            Set
                Me("cp_IOPoints_DelimiterStart") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property cp_IOPoints_DelimiterEnd() As String
            Get
                Return CType(Me("cp_IOPoints_DelimiterEnd"),String)
            End Get
            Set
                Me("cp_IOPoints_DelimiterEnd") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>&lt;Version&gt;1.0.0.0&lt;/Version&gt;&lt;Name&gt;Coordinates&lt;/Name&gt;&lt;Type&gt;Body&lt;/Type&gt;&lt;OnObjectStart&gt;&lt;/OnObjectStart&gt;&lt;OnCoordinate&gt;[X],[Y],[Z]&lt;/OnCoordinate&gt;&lt;OnObjectEnd&gt;&lt;/OnObjectEnd&gt;</string></ArrayOfString>")>  _
        Public Property cp_IOPoints_Content() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("cp_IOPoints_Content"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("cp_IOPoints_Content") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Millimeters")>  _
        Public Property cp_IOPoints_UnitsCoordinates() As String
            Get
                Return CType(Me("cp_IOPoints_UnitsCoordinates"),String)
            End Get
            Set
                Me("cp_IOPoints_UnitsCoordinates") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute(".")>  _
        Public Property cp_IOPoints_DecimalSeparator() As String
            Get
                Return CType(Me("cp_IOPoints_DecimalSeparator"),String)
            End Get
            Set
                Me("cp_IOPoints_DecimalSeparator") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("IJK")>  _
        Public Property cp_IOPoints_UnitsDirection() As String
            Get
                Return CType(Me("cp_IOPoints_UnitsDirection"),String)
            End Get
            Set
                Me("cp_IOPoints_UnitsDirection") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Degrees")>  _
        Public Property cp_IOPoints_AngleType() As String
            Get
                Return CType(Me("cp_IOPoints_AngleType"),String)
            End Get
            Set
                Me("cp_IOPoints_AngleType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property cp_IOPoints_DecimalResolution() As Integer
            Get
                Return CType(Me("cp_IOPoints_DecimalResolution"),Integer)
            End Get
            Set
                Me("cp_IOPoints_DecimalResolution") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>X</string><string>Y</string><string>Z</string><string>I</string><string>J</string><string>K</string><string>D</string></ArrayOfString>")>  _
        Public Property cp_IOPoints_ExplicitValues() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("cp_IOPoints_ExplicitValues"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("cp_IOPoints_ExplicitValues") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>1</string><string>2</string><string>3</string><string>0</string><string>0</string><string>0</string><string>0</string></ArrayOfString>")>  _
        Public Property cp_IOPoints_ColumnValues() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("cp_IOPoints_ColumnValues"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("cp_IOPoints_ColumnValues") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("44")>  _
        Public Property cp_IOPoints_ASCIIColumnSplitter() As Byte
            Get
                Return CType(Me("cp_IOPoints_ASCIIColumnSplitter"),Byte)
            End Get
            Set
                Me("cp_IOPoints_ASCIIColumnSplitter") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0'0'0")>  _
        Public Property cp_IOPoints_Transladation() As String
            Get
                Return CType(Me("cp_IOPoints_Transladation"),String)
            End Get
            Set
                Me("cp_IOPoints_Transladation") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0'0'0")>  _
        Public Property cp_IOPoints_Rotation3D() As String
            Get
                Return CType(Me("cp_IOPoints_Rotation3D"),String)
            End Get
            Set
                Me("cp_IOPoints_Rotation3D") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.001")>  _
        Public Property cp_IOPoints_Tolerance() As String
            Get
                Return CType(Me("cp_IOPoints_Tolerance"),String)
            End Get
            Set
                Me("cp_IOPoints_Tolerance") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Normals")>  _
        Public Property cp_IOPoints_LayerNormals() As String
            Get
                Return CType(Me("cp_IOPoints_LayerNormals"),String)
            End Get
            Set
                Me("cp_IOPoints_LayerNormals") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Thickness")>  _
        Public Property cp_IOPoints_LayerThickness() As String
            Get
                Return CType(Me("cp_IOPoints_LayerThickness"),String)
            End Get
            Set
                Me("cp_IOPoints_LayerThickness") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Magnet")>  _
        Public Property cp_IOPoints_LayerMagnet() As String
            Get
                Return CType(Me("cp_IOPoints_LayerMagnet"),String)
            End Get
            Set
                Me("cp_IOPoints_LayerMagnet") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Polyline")>  _
        Public Property cp_IOPoints_OutputObject() As String
            Get
                Return CType(Me("cp_IOPoints_OutputObject"),String)
            End Get
            Set
                Me("cp_IOPoints_OutputObject") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property cp_IOPoints_HairSize() As String
            Get
                Return CType(Me("cp_IOPoints_HairSize"),String)
            End Get
            Set
                Me("cp_IOPoints_HairSize") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("ByChord")>  _
        Public Property cp_IOPoints_CoordinatesMethod() As String
            Get
                Return CType(Me("cp_IOPoints_CoordinatesMethod"),String)
            End Get
            Set
                Me("cp_IOPoints_CoordinatesMethod") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property cp_IOPoints_DistanceBetweenCoordinates() As String
            Get
                Return CType(Me("cp_IOPoints_DistanceBetweenCoordinates"),String)
            End Get
            Set
                Me("cp_IOPoints_DistanceBetweenCoordinates") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("ASCII XYZ Files")>  _
        Public Property obj_Options_Description() As String
            Get
                Return CType(Me("obj_Options_Description"),String)
            End Get
            Set
                Me("obj_Options_Description") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>xyz</string><string>pts</string><string>txt</string></ArrayOfString>")>  _
        Public Property obj_Options_Extensions() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("obj_Options_Extensions"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("obj_Options_Extensions") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
        Public Property wf_Options_DefaultLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("wf_Options_DefaultLocation"),Global.System.Drawing.Point)
            End Get
            Set
                Me("wf_Options_DefaultLocation") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property wf_About_LastNewsUpdate() As String
            Get
                Return CType(Me("wf_About_LastNewsUpdate"),String)
            End Get
            Set
                Me("wf_About_LastNewsUpdate") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.xPoints4Rhino_Common.My.MySettings
            Get
                Return Global.xPoints4Rhino_Common.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
