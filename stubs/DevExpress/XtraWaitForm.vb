''' Stand-in for the DevExpress progress panel: the form only declares it, so a plain Panel.

Namespace DevExpress.XtraWaitForm

    Public Class ProgressPanel
        Inherits Panel
    End Class

End Namespace
