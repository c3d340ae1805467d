''' Stand-in for the DevExpress label control and border styles: only what this program's forms set,
''' on top of the Windows Forms Label.

Imports DevExpress.Utils

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>
    ''' Border style of an editor or tab control.
    ''' </summary>
    Public Enum BorderStyles
        [Default]
        NoBorder
    End Enum

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>
    ''' A Label with appearances; the normal appearance is applied to the label.
    ''' </summary>
    Public Class LabelControl
        Inherits Label

        Public Sub New()
            Appearance = New AppearanceObject(Me)
            AppearanceDisabled = New AppearanceObject(Nothing)
            AppearanceHovered = New AppearanceObject(Nothing)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
        Public ReadOnly Property AppearanceDisabled As AppearanceObject
        Public ReadOnly Property AppearanceHovered As AppearanceObject
        Public Property ShowLineShadow As Boolean

        ''' <summary>
        ''' Where the image sits: the label's ImageAlign.
        ''' </summary>
        Public Property ImageAlignment As ContentAlignment
            Get
                Return ImageAlign
            End Get
            Set(value As ContentAlignment)
                ImageAlign = value
            End Set
        End Property

    End Class

End Namespace
