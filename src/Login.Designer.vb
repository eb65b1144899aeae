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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblUser = New Telerik.WinControls.UI.RadLabel()
        Me.lblPassword = New Telerik.WinControls.UI.RadLabel()
        Me.txtUser = New Telerik.WinControls.UI.RadTextBox()
        Me.txtPassword = New Telerik.WinControls.UI.RadTextBox()
        Me.btnUpdate = New Telerik.WinControls.UI.RadButton()
        Me.lblAdapter = New Telerik.WinControls.UI.RadLabel()
        Me.lstLanguage = New Telerik.WinControls.UI.RadDropDownList()
        Me.lblLanguage = New Telerik.WinControls.UI.RadLabel()
        Me.btnOffline = New Telerik.WinControls.UI.RadButton()
        Me.lstAdapter = New Telerik.WinControls.UI.RadDropDownList()
        Me.tmrUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.Listing = New Telerik.WinControls.UI.RadListControl()
        Me.SuspendLayout()
        '
        'lblUser
        '
        Me.lblUser.Location = New System.Drawing.Point(12, 15)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(80, 18)
        Me.lblUser.Text = "User"
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(12, 43)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(80, 18)
        Me.lblPassword.Text = "Password"
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(100, 12)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(248, 20)
        Me.txtUser.TabIndex = 0
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(100, 40)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(248, 20)
        Me.txtPassword.TabIndex = 1
        '
        'lblAdapter
        '
        Me.lblAdapter.Location = New System.Drawing.Point(12, 71)
        Me.lblAdapter.Name = "lblAdapter"
        Me.lblAdapter.Size = New System.Drawing.Size(80, 18)
        Me.lblAdapter.Text = "Adapter"
        '
        'lstAdapter
        '
        Me.lstAdapter.Items.AddRange(New Object() {"IXXAT USB-to-CAN", "Wi-Fi"})
        Me.lstAdapter.Location = New System.Drawing.Point(100, 68)
        Me.lstAdapter.Name = "lstAdapter"
        Me.lstAdapter.Size = New System.Drawing.Size(248, 21)
        Me.lstAdapter.TabIndex = 2
        '
        'lblLanguage
        '
        Me.lblLanguage.Location = New System.Drawing.Point(12, 99)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(80, 18)
        Me.lblLanguage.Text = "Language"
        '
        'lstLanguage
        '
        Me.lstLanguage.Items.AddRange(New Object() {"English", "Italiano"})
        Me.lstLanguage.Location = New System.Drawing.Point(100, 96)
        Me.lstLanguage.Name = "lstLanguage"
        Me.lstLanguage.Size = New System.Drawing.Size(248, 21)
        Me.lstLanguage.TabIndex = 3
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(100, 126)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(120, 26)
        Me.btnUpdate.TabIndex = 4
        Me.btnUpdate.Text = "Update"
        '
        'btnOffline
        '
        Me.btnOffline.Location = New System.Drawing.Point(228, 126)
        Me.btnOffline.Name = "btnOffline"
        Me.btnOffline.Size = New System.Drawing.Size(120, 26)
        Me.btnOffline.TabIndex = 5
        '
        'tmrUpdate
        '
        Me.tmrUpdate.Interval = 250
        '
        'Listing
        '
        Me.Listing.Location = New System.Drawing.Point(12, 162)
        Me.Listing.Name = "Listing"
        Me.Listing.Size = New System.Drawing.Size(336, 226)
        Me.Listing.TabIndex = 6
        '
        'Login
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 400)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblAdapter)
        Me.Controls.Add(Me.lstAdapter)
        Me.Controls.Add(Me.lblLanguage)
        Me.Controls.Add(Me.lstLanguage)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnOffline)
        Me.Controls.Add(Me.Listing)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Login"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SELDATO"
        Me.ResumeLayout(False)

    End Sub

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
