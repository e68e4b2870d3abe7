' Stand-in for the ZWCAD .NET API (ZWCAD is a CAD program that can't be had here): only the
' members that 001_PELROTOR calls. Host.vb beside it stands in for the program that runs plug-ins.
Imports System.Windows.Forms

Namespace Global.ZwSoft.ZwCAD.Runtime
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Method)>
    Public Class LispFunctionAttribute
        Inherits CommandMethodAttribute
        Public Sub New(globalName As String)
            MyBase.New(globalName)
        End Sub
    End Class
End Namespace

Namespace Global.ZwSoft.ZwCAD.ApplicationServices
    Public Class Application
        Public Shared Sub ShowModalDialog(form As Form)
            form.ShowDialog()
        End Sub

        Public Shared Sub ShowModelessDialog(form As Form)
            form.Show()
        End Sub
    End Class
End Namespace

Namespace Global.ZwSoft.ZwCAD.DatabaseServices
    Public Enum LispDataType
        Text = 5005
    End Enum

    Public Structure TypedValue
        Public ReadOnly TypeCode As Integer
        Public ReadOnly Value As Object
        Public Sub New(typeCode As Integer, value As Object)
            Me.TypeCode = typeCode
            Me.Value = value
        End Sub
    End Structure

    Public Class ResultBuffer
        Private ReadOnly Values As TypedValue()
        Public Sub New(ParamArray values As TypedValue())
            Me.Values = values
        End Sub

        Public Function AsArray() As TypedValue()
            Return Values
        End Function
    End Class
End Namespace
