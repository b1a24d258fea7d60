' Applies selection and then click handling to the last input in one step, and stops at once
' without waiting for further input.
Option Explicit On 
Option Strict On

Imports System
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace GoWeb
<Serializable()> _
Public Class GoToolSelecting
    Inherits GoTool

    Public Sub New(ByVal v As GoView)
        MyBase.New(v)
    End Sub

    Public Overrides Sub Start()
        Me.DoSelect(Me.LastInput)
        Me.DoClick(Me.LastInput)
        Me.StopTool()
    End Sub


End Class
End Namespace
