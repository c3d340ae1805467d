''' Stand-in for the DevExpress tab control: only what this program's forms set, on top of the
''' Windows Forms TabControl.

Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.XtraTab

    ''' <summary>
    ''' A TabControl whose pages are XtraTabPages; its appearance font is applied to the control.
    ''' </summary>
    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Public Sub New()
            Appearance = New AppearanceObject(Me)
        End Sub

        Public Shadows ReadOnly Property Appearance As AppearanceObject
        Public Property BorderStyle As DevExpress.XtraEditors.Controls.BorderStyles
        Public Property PaintStyleName As String

        ''' <summary>
        ''' The selected page: the base SelectedTab.
        ''' </summary>
        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                SelectedTab = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing is deferred during initialization.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    ''' <summary>
    ''' A page of the XtraTabControl.
    ''' </summary>
    Public Class XtraTabPage
        Inherits TabPage
    End Class

End Namespace
