''' <summary>
''' Shared definitions for the program: default tolerances and a decimal resolution, a FormatNumber
''' extension for Double, plain X/Y/Z structures of Single, and small enums. Each enum reserves 0
''' for Unset, so a field or variable that is never assigned reads as Unset.
''' </summary>
Module _Declares

#Region " General"

    ' ToleranceValue
    Friend Const cDefaultTolerance As Double = 0.001
    ' ToleranceAngle
    Friend Const cDefaultToleranceAngle As Double = 1.0#

    ' Decimal Resolution
    Friend Const cDefaultDecimalResolution As Integer = 12

    ''' <summary>
    ''' Value.FormatNumber(decimals), the same text as lib_Math.FormatNumber.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Friend Function FormatNumber(ivValue As Double, ivDecimalResolution As Integer) As String
        ' Delegates to torleRex.lib_Math.FormatNumber, so value.FormatNumber(12) and
        ' lib_Math.FormatNumber(value, 12) give identical text; cDefaultDecimalResolution is the
        ' usual argument.
        Return torleRex.lib_Math.FormatNumber(ivValue, ivDecimalResolution)
    End Function

#End Region


End Module

''' <summary>
''' Fields are Single, not Double, so values keep about seven significant digits; copies of the
''' structure are independent values.
''' </summary>
Public Structure angle_3D
    Public x As Single
    Public y As Single
    Public z As Single
End Structure

Public Structure length_3D
    Public x As Single
    Public y As Single
    Public z As Single
End Structure

Public Enum eAxisDirection As Integer
    Unset = 0
    X = 1
    Y = 2
    Z = 3
    User = 4
End Enum

Public Enum eClockDirection As Integer
    Unset = 0
    CW = 1
    CCW = 2
    User = 3
End Enum

Public Enum eConnection As Integer
    Unset = 0
    Disconnected = 1
    Connected = 2
    Ready = 3
End Enum

Public Enum eCornerType As Integer
    Unset = 0
    Sharp = 1
    Chamfer = 2
    Fillet = 3
End Enum

Public Enum eCurveExtensionStyle As Integer
    Unset = 0
    Natural = 1
    Line = 2
    Arc = 3
    Smooth = 4
End Enum

Public Enum eFootDirection As Integer
    Unset = 0
    X = 1
    XReversed = 2
    Y = 3
    YReversed = 4
End Enum

Public Enum eFootDisplay As Integer
    Unset = 0
    Walk = 1
    Cross = 2
    [Single] = 3
End Enum

Public Enum eFootSide As Integer
    Unset = 0
    Right = 1
    Left = 2
End Enum

Public Enum eOutputProperties As Integer
    Unset = 0
    ActiveLayer = 1
    Input = 2
End Enum

Public Enum eView As Integer
    Unset = 0
    Top = 1
    Bottom = 2
    Left = 3
    Right = 4
    Front = 5
    Back = 6
End Enum

''' <summary>
''' Results that GP_Get adds to Rhino.Input.GetResult, cast into it; the values stay clear of
''' GetResult's own.
''' </summary>
Public Enum gp_CustomGetResult As Integer
    Enter = 1001
    Undo = 1002
    Redo = 1003
End Enum
