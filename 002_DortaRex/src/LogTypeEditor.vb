' Lets a property grid edit a LogType value through a drop-down. GetEditStyle asks for the
' drop-down style. EditValue shows a CtrlLogTypeEditor through the host's editor service and
' returns the value the control holds when the drop-down closes. Values of any other type go to
' the base editor.
Option Explicit On
Option Strict On

Imports System
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Public Class LogTypeEditor
    Inherits Design.UITypeEditor

    Public Overloads Overrides Function EditValue(ByVal context As ComponentModel.ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object

        If value IsNot Nothing AndAlso value.GetType Is GetType(LogType) Then
            ' Get the editor service that hosts the drop-down.
            Dim wfes As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

            ' Without an editor service, return Nothing.
            If wfes Is Nothing Then
                Return Nothing
            End If

            ' DropDownControl returns only once the drop-down closes, so the value read afterwards
            ' is final. Using then disposes the control.
            Using clte As New CtrlLogTypeEditor()
                clte.LogType = CType(value, LogType)

                ' Display the control.
                wfes.DropDownControl(clte)

                ' Retrieve the value of the control.
                value = clte.LogType

                Return value
            End Using

        Else
            Return MyBase.EditValue(context, provider, value)
        End If
    End Function

    Public Overloads Overrides Function GetEditStyle(ByVal context As ComponentModel.ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

End Class
