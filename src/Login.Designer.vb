<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Login
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblUser As Telerik.WinControls.UI.RadLabel
    Friend WithEvents lblPassword As Telerik.WinControls.UI.RadLabel
    Friend WithEvents txtUser As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtPassword As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents btnUpdate As Telerik.WinControls.UI.RadButton
    Friend WithEvents lblAdapter As Telerik.WinControls.UI.RadLabel
    Friend WithEvents lstLanguage As Telerik.WinControls.UI.RadDropDownList
    Friend WithEvents lblLanguage As Telerik.WinControls.UI.RadLabel
    Friend WithEvents btnOffline As Telerik.WinControls.UI.RadButton
    Friend WithEvents lstAdapter As Telerik.WinControls.UI.RadDropDownList
    Friend WithEvents tmrUpdate As System.Windows.Forms.Timer
    Friend WithEvents Listing As Telerik.WinControls.UI.RadListControl
End Class
