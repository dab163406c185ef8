' Stand-in for the DevExpress WinForms suite, which no package registry serves: DevExpress.XtraTab, on a plain WinForms TabControl.
Imports System.ComponentModel

Namespace DevExpress.XtraTab

    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private _pending As XtraTabPage

        ''' <summary>The selected page (a page not added yet is selected once it is added).</summary>
        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                If value IsNot Nothing AndAlso TabPages.Contains(value) Then
                    SelectedTab = value
                    _pending = Nothing
                Else
                    _pending = value
                End If
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If _pending IsNot Nothing AndAlso e.Control Is _pending Then SelectedTabPage = _pending
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class XtraTabPage
        Inherits TabPage
    End Class

End Namespace
