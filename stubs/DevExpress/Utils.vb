''' Stand-in for the DevExpress appearance settings and enums: only what this program's forms set,
''' applied to the Windows Forms control that owns them.

Namespace DevExpress.Utils

    ''' <summary>
    ''' A three-state Boolean: true, false or the default.
    ''' </summary>
    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    ''' <summary>
    ''' Horizontal text alignment.
    ''' </summary>
    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    ''' <summary>
    ''' Vertical text alignment.
    ''' </summary>
    Public Enum VertAlignment
        [Default]
        Top
        Center
        Bottom
    End Enum

    ''' <summary>
    ''' A control's font and back colour, each used only when its option is set.
    ''' </summary>
    Public Class AppearanceObject

        Private ReadOnly mOwner As Control
        Private mFont As Font
        Private mBackColor As Color

        ''' <summary>
        ''' owner receives the settings in use; Nothing keeps them only (a state's appearance).
        ''' </summary>
        Public Sub New(owner As Control)
            mOwner = owner
            Options = New AppearanceOptions(Me)
            TextOptions = New TextOptions()
        End Sub

        Public ReadOnly Property Options As AppearanceOptions
        Public ReadOnly Property TextOptions As TextOptions

        Public Property Font As Font
            Get
                Return mFont
            End Get
            Set(value As Font)
                mFont = value
                Apply()
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return mBackColor
            End Get
            Set(value As Color)
                mBackColor = value
                Apply()
            End Set
        End Property

        ''' <summary>
        ''' Copies the settings whose option is set onto the owner control.
        ''' </summary>
        Friend Sub Apply()
            If mOwner Is Nothing Then Return
            If Options.UseFont AndAlso mFont IsNot Nothing Then mOwner.Font = mFont
            If Options.UseBackColor Then mOwner.BackColor = mBackColor
        End Sub

    End Class

    ''' <summary>
    ''' Which of an appearance's settings are used.
    ''' </summary>
    Public Class AppearanceOptions

        Private ReadOnly mAppearance As AppearanceObject
        Private mUseFont As Boolean
        Private mUseBackColor As Boolean

        Public Sub New(appearance As AppearanceObject)
            mAppearance = appearance
        End Sub

        Public Property UseFont As Boolean
            Get
                Return mUseFont
            End Get
            Set(value As Boolean)
                mUseFont = value
                mAppearance.Apply()
            End Set
        End Property

        Public Property UseBackColor As Boolean
            Get
                Return mUseBackColor
            End Get
            Set(value As Boolean)
                mUseBackColor = value
                mAppearance.Apply()
            End Set
        End Property

        Public Property UseTextOptions As Boolean

    End Class

    ''' <summary>
    ''' Text alignment of an appearance.
    ''' </summary>
    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
        Public Property VAlignment As VertAlignment
    End Class

End Namespace
