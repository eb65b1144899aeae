' Stand-in for Telerik's WinForms controls (Telerik.WinControls.UI), which no registry here serves:
' plain Windows Forms controls with the members that SELDATO calls.
Imports System.Drawing
Imports System.Windows.Forms

Public Class RadLabel
    Inherits Label
End Class

Public Class RadTextBox
    Inherits TextBox
End Class

Public Class RadButton
    Inherits Button
End Class

''' <summary>
''' A fixed list to choose from, whose SelectedIndexChanged carries PositionChangedEventArgs.
''' </summary>
Public Class RadDropDownList
    Inherits ComboBox
    Public Shadows Event SelectedIndexChanged(sender As Object, e As Data.PositionChangedEventArgs)

    Public Sub New()
        DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        RaiseEvent SelectedIndexChanged(Me, New Data.PositionChangedEventArgs)
    End Sub
End Class

''' <summary>
''' A list of lines, each drawn in its own colour.
''' </summary>
Public Class RadListControl
    Inherits ListBox
    Public Shadows ReadOnly Property Items As RadListDataItemCollection

    Public Sub New()
        Items = New RadListDataItemCollection(Me)
        DrawMode = DrawMode.OwnerDrawFixed
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index >= 0 Then
            TextRenderer.DrawText(e.Graphics, Items(e.Index).Text, e.Font, e.Bounds, Items(e.Index).ForeColor, TextFormatFlags.Left)
        End If
    End Sub
End Class

Public Class RadListDataItemCollection
    Inherits ObjectModel.Collection(Of RadListDataItem)
    Private ReadOnly Owner As RadListControl

    Friend Sub New(owner As RadListControl)
        Me.Owner = owner
    End Sub

    Public Overloads Sub Add(text As String)
        Add(New RadListDataItem With {.Owner = Owner, .Text = text})
    End Sub

    ''' <summary>
    ''' Only inserts reach the ListBox here, so removing or clearing items leaves the drawn list as
    ''' it was, unlike Telerik, whose control shows the change.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer, item As RadListDataItem)
        MyBase.InsertItem(index, item)
        CType(Owner, ListBox).Items.Insert(index, item)
    End Sub
End Class

Public Class RadListDataItem
    Friend Owner As RadListControl
    Private mText As String
    Private mForeColor As Color

    Public Property Text As String
        Get
            Return mText
        End Get
        Set(value As String)
            mText = value
            Owner.Invalidate()
        End Set
    End Property

    Public Property ForeColor As Color
        Get
            Return mForeColor
        End Get
        Set(value As Color)
            mForeColor = value
            Owner.Invalidate()
        End Set
    End Property

    Public WriteOnly Property Selected As Boolean
        Set(value As Boolean)
            Owner.SelectedIndex = If(value, Owner.Items.IndexOf(Me), -1)
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return mText
    End Function
End Class

Namespace Data
    ''' <summary>
    ''' In this stub it carries no position, unlike Telerik's, which holds the new one, so the index
    ''' must be read from the sender.
    ''' </summary>
    Public Class PositionChangedEventArgs
        Inherits EventArgs
    End Class
End Namespace
