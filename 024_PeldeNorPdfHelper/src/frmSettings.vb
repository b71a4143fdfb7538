' Declares part of a designer-generated Windows Forms class holding a component container plus one
' Integer and one Boolean private field.
Imports System.Drawing.Printing
Imports System.Security.Cryptography

Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Private intLocalEnableAutomation As Integer
    Private blnResetCounter As Boolean
End Class
